/*
 * Out-of-browser main view model that passes its host control and settings unchanged to
 * MainLocalViewModel and changes only how the login window opens.
 */
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using System.Windows.Controls;

namespace TORVATRA.Player.Silverlight.EvteNor.ViewModel
{
    public class MainLocalSilverlightViewModel : MainLocalViewModel
    {

        public MainLocalSilverlightViewModel(
            System.Windows.Controls.Control control,
            IWebServerSettings webserverSettings,
            ILicenseProcessSettings licenseProcessSettings,
            ILocalFolderPathSettings localFolderPathSettings
            ) : base(control, webserverSettings, licenseProcessSettings, localFolderPathSettings) { }

        public override void ShowLoginWindow(object sender)
        {
            // BeginInvoke queues the window creation on _control's UI dispatcher, so callers on
            // any thread are served and the method returns before the window shows.
            _control.Dispatcher.BeginInvoke(() =>
            {
                LoginWindow window = new LoginWindow(this);
                window.Show();
            });
        }
    }
}
