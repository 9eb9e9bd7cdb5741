/*
 * Code-behind for a user control that loads its XAML markup and then binds itself to a new
 * LODLiveBrowserViewModel built from server and license settings.
 */
using Microsoft.Web.Media.SmoothStreaming;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using TORVATRA.Player.Silverlight.RenmeVo.Settings;
using TORVATRA.Player.Silverlight.Control;
using System.Windows.Threading;
using TORVATRA.Player.Silverlight.RenmeVo.ViewModel;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class LODViewer : System.Windows.Controls.UserControl
    {
        public LODViewer()
        {
            this.InitializeComponent();
            // The view model receives the control itself, the object returned by
            // WebServerSettings.getInstance, and a new LicenseProcessLODSettings created for each
            // control.
            this.DataContext = new LODLiveBrowserViewModel(this, RenmeVo.Settings.WebServerSettings.getInstance(), new RenmeVo.Settings.LicenseProcessLODSettings());
        }

    }
}
