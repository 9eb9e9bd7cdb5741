using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Error;
using TORVATRA.Common;
using TORVATRA.Player.Data;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.Util;
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Data.Local;

namespace TORVATRA.Player.Silverlight.EvteNor.ViewModel
{
    /// <summary>
    /// The installed player's main view model, whose login prompt opens the Silverlight LoginWindow
    /// as a child window.
    /// </summary>
    public class MainLocalSilverlightViewModel : MainLocalViewModel
    {

        public MainLocalSilverlightViewModel(System.Windows.Controls.Control control, IWebServerSettings webserverSettings, ILicenseProcessSettings licenseProcessSettings, ILocalFolderPathSettings localFolderPathSettings)
            : base(control, webserverSettings, licenseProcessSettings, localFolderPathSettings) { }

        /// <summary>
        /// The sender and both callbacks are ignored. The window is created on the control's
        /// dispatcher, so this can be called from any thread, and each call opens a new window.
        /// </summary>
        public override void ShowLoginWindow(object sender = null, Action<LicenseInfo> onSuccess = null, Action<string, int> onFailed = null)
        {
            _control.Dispatcher.BeginInvoke(() =>
            {
                var loginWindow = new LoginWindow(this);
                loginWindow.Show();
            });
        }

    }
}
