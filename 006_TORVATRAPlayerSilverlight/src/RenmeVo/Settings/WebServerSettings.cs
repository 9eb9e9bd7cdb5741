/*
 * Keeps one lazily created settings object. Its WebAPIHost setter derives both the http and https
 * service URIs, so the two URIs always follow the last accepted host.
 */
using System;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Silverlight.RenmeVo.Settings
{
    /// <summary>
    /// RenmeVo のWebAPIサーバー設定。ホストはLOD初期設定の Category（www.torvatra.com）です。
    /// </summary>
    public class WebServerSettings : IWebServerSettings
    {
        private static WebServerSettings settings_;

        public static WebServerSettings getInstance()
        {
            if (settings_ == null)
            {
                settings_ = new WebServerSettings();
            }
            return settings_;
        }

        private WebServerSettings()
        {
            // Going through the setter here fills both URIs during construction, so they are set
            // before getInstance returns.
            this.WebAPIHost = "www.torvatra.com";
        }

        private String _webAPIHost;
        public String WebAPIHost
        {
            get { return this._webAPIHost; }
            set
            {
                // A null or blank host is ignored, and the previous host and both URIs stay as
                // they were.
                if (String.IsNullOrWhiteSpace(value)) return;
                this._webAPIHost = value;
                // The host is joined directly before WebAPIPath, whose leading slash separates the
                // two.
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

        public ActionSettingType ActionSettingType
        {
            get { return ActionSettingType.URL; }
        }

        public bool IsDevelopment { get; set; }

        public String ApplicationType
        {
            get { return "RenmeVo"; }
        }
    }
}
