/*
 * Builds the player's root view and chooses its view model by where the application runs. Out of
 * the browser, it gets a local view model with local license and folder settings. In the browser,
 * it gets one with browser license settings and the startup arguments. Both branches share the
 * WebServerSettings.getInstance() result.
 */
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Media.Effects;

using Microsoft.Web.Media.SmoothStreaming;

using TORVATRA.Player.Silverlight.View.AddChapter;

using TORVATRA.Player.Control;
using TORVATRA.Player.ViewModel;

using TORVATRA.Player.Media;
using TORVATRA.Player.Chapter;

using TORVATRA.Player.Silverlight.Control;
using TORVATRA.Player.Silverlight.Common;
using TORVATRA.Player.Silverlight.EvteNor;
using TORVATRA.Player.Silverlight.EvteNor.ViewModel;
using TORVATRA.Player.Silverlight.EvteNor.Settings;

using TORVATRA.Player.Silverlight.Control.ChapterControl;
using TORVATRA.Player.Control.ChapterControl;
using TORVATRA.Player.Silverlight.ViewModel;

using TORVATRA.Player.Settings;
using TORVATRA.Player.Setting;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class Player : UserControl
    {

        public Player(
            StartupEventArgs args
            )
        {
            // The XAML elements are created before the DataContext is set, so their bindings
            // resolve against the new view model.
            InitializeComponent();

            //※ここはそのままでOK
            if (App.Current.IsRunningOutOfBrowser)
            {
                this.DataContext = new MainLocalSilverlightViewModel(
                    this,
                    WebServerSettings.getInstance(),
                    new LicenseProcessLocalSettings(),
                    new LocalFolderPathSettings());
            }
            else
            {
                // Only this branch uses args; the out-of-browser view model is built without them.
                this.DataContext = new MainBrowserViewModel(
                    this,
                    WebServerSettings.getInstance(),
                    new LicenseProcessBrowserSettings(),
                    args
                    );
            }

        }

    }
}
