/*
 * Builds the player view and its view model. The choice depends on whether the application is
 * running out of browser (installed) or in a browser page, and each view model gets the matching
 * settings.
 */
using System.Windows;
using System.Windows.Controls;

using TORVATRA.Player.Setting;

using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Silverlight.EvteNor.Settings;
using TORVATRA.Player.Silverlight.EvteNor.ViewModel;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class Player : UserControl
    {
        /// <summary>
        /// プレイアブルコンテンツクラス
        /// </summary>
        /// <param name="args"></param>
        public Player(StartupEventArgs args)
        {
            InitializeComponent();

            // ViewModelに必要な設定クラスを注入
            // ビューはネットかローカルかを識別
            if (Application.Current.IsRunningOutOfBrowser)
            {
                // The installed player gets local license handling and the local folder paths.
                // Both share the single WebServerSettings instance.
                this.DataContext = new MainLocalSilverlightViewModel(
                    this, WebServerSettings.getInstance(),
                    new LicenseProcessLocalSettings(),
                    new LocalFolderPathSettings());
            }
            else
            {
                // The browser player gets browser license handling and the startup arguments in
                // place of folder paths.
                this.DataContext = new MainBrowserViewModel(
                    this, WebServerSettings.getInstance(),
                    new LicenseProcessBrowserSettings(),
                    args);
            }
        }



    }
}
