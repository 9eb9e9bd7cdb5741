using System;
using System.Windows;
using System.Windows.Controls;
using TORVATRA.Environment;

using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.Settings;


namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>
    /// Holds the web API host and URIs in a single shared instance. At construction it picks the
    /// R18 host when the page that hosts the application was loaded from it, and the normal host
    /// otherwise. Setting WebAPIHost rebuilds the HTTP and HTTPS URIs from the host and the fixed
    /// service path.
    /// </summary>
    public class WebServerSettings : IWebServerSettings
    {

        private static WebServerSettings settings_;
        /// <summary>
        /// インスタンスの取得
        /// </summary>
        /// <returns></returns>
        public static WebServerSettings getInstance()
        {
            // The instance is created on the first call, and later calls return that same object.
            if (settings_ == null)
            {
                settings_ = new WebServerSettings();
            }

            return settings_;
        }

        private readonly String TORVATRA_COM = "www.videostore.example";
        private readonly String TORVATRA_COJP = "www.videostore-r18.example";

        private WebServerSettings()
        {
            
            //R18版の場合はR18用のホスト
            this.isR18 = Application.Current.Host.Source.AbsoluteUri.IndexOf(TORVATRA_COJP) != -1;
            if (this.isR18)
            {
                this.WebAPIHost = this.TORVATRA_COJP;
            }else{
                this.WebAPIHost = this.TORVATRA_COM;
            }
        }

        private String _webAPIHost;
        public String WebAPIHost
        {
            get {
                return this._webAPIHost;
            }
            set {
                // A blank or whitespace host is ignored, so the host and both URIs keep their
                // previous values.
                if (String.IsNullOrWhiteSpace( value)) return;
                this._webAPIHost = value;
                this.WebAPIHTTPUri = new Uri("http://" + this._webAPIHost + this.WebAPIPath);
                this.WebAPIHTTPSUri = new Uri("https://" + this._webAPIHost + this.WebAPIPath);
            }
        }
        public String WebAPIPath
        {
            get { return "/service/-/silverlight_torvatra/"; }
        }
        
        public Uri WebAPIHTTPUri { get; private set; }
        public Uri WebAPIHTTPSUri { get; private set; }



        /// <summary>
        /// Always reports Browser, whether or not the application is running out of browser.
        /// </summary>
        public ActionSettingType ActionSettingType
        {
            get { return ActionSettingType.Browser; }
        }
        public bool IsDevelopment
        {
            get;set;
        }





        public String ApplicationType
        {
            get { return "TORVATRA"; }
        }



        /// <summary>
        /// Set only by the constructor, and it tells whether the R18 host was chosen.
        /// </summary>
        public bool isR18
        {
            private set;
            get;
        }
    }
}
