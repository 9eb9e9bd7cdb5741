/*
 * Holds the web API server settings as a lazily created single instance. The private constructor
 * inspects the address the application was loaded from. If that address contains TORVATRA_COJP,
 * isR18 becomes true and that host is used; otherwise TORVATRA_COM is used. Assigning WebAPIHost
 * rebuilds WebAPIHTTPUri and WebAPIHTTPSUri from the host and WebAPIPath, so both URIs follow the
 * current host.
 */
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.Settings;
using TORVATRA.Player.Error;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Threading;
using TORVATRA.Util;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>
    /// Webサーバの設定
    /// </summary>
    public class WebServerSettings : IWebServerSettings
    {
        private static WebServerSettings settings_;

        /// <summary>
        /// The instance is created on the first call and reused afterwards; its constructor needs
        /// Application.Current to be available.
        /// </summary>
        public static WebServerSettings getInstance()
        {
            if (settings_ == null)
            {
                settings_ = new WebServerSettings();
            }
            return settings_;
        }

        private string _webAPIHost;

        /// <summary>httpアドレスのドメイン</summary>
        private readonly string TORVATRA_COM = "www.video-intl.example";
        /// <summary>httpアドレスのドメイン</summary>
        private readonly string TORVATRA_COJP = "www.video-home.example";

        private WebServerSettings()
        {
            // IndexOf returns -1 when the domain is absent, so the negation is true whenever
            // TORVATRA_COJP occurs anywhere in the source URI.
            isR18 = !(Application.Current.Host.Source.AbsoluteUri.IndexOf(TORVATRA_COJP) == -1);

            WebAPIHost = isR18 ? TORVATRA_COJP : TORVATRA_COM;
        }
        
        public string WebAPIHost
        {
            set
            {
                // Null or blank hosts are ignored, leaving the previous host and both URIs
                // unchanged.
                if (String.IsNullOrWhiteSpace(value))
                {
                    return;
                }

                _webAPIHost = value;
                // For a host h, both URIs become scheme plus h plus WebAPIPath, which is why
                // WebAPIPath begins with a slash.
                WebAPIHTTPUri   = new Uri("http://" + _webAPIHost + WebAPIPath);
                WebAPIHTTPSUri  = new Uri("https://" + _webAPIHost + WebAPIPath);
            }
            get
            {
                return _webAPIHost;
            }
        }

        public string WebAPIPath
        {
            get { return "/service/-/silverlight_torvatra/"; }
        }

        public Uri WebAPIHTTPUri
        {
            private set;get;
        }

        public Uri WebAPIHTTPSUri
        {
            private set;get;
        }

        public ActionSettingType ActionSettingType 
        {
            get { return ActionSettingType.ServerAndLocal; }
        }

        public bool IsDevelopment
        {
            set; get;
        }

        public string ApplicationType
        {
            get { return "TORVATRA"; }
        }

        public bool isR18
        {
            get;
            private set;
        }
    }
}
