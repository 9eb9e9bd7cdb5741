// The part of Setting that Silverlight's build generates from Setting.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class Setting : System.Windows.Controls.UserControl
    {
        internal System.Windows.Controls.Grid LayoutRoot;
        internal System.Windows.VisualStateGroup Tab;
        internal System.Windows.VisualState TabPlayList;
        internal System.Windows.VisualState TabChapter;
        internal System.Windows.Shapes.Rectangle PlayListBgColor_01;
        internal System.Windows.Shapes.Rectangle PlayListBgColo_02;
        internal System.Windows.Controls.StackPanel Version;
        internal System.Windows.Controls.TextBlock VersionText;
        internal System.Windows.Controls.Primitives.ToggleButton PlayListSettingBtn;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight;component/View/Setting.xaml", System.UriKind.Relative));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
            this.Tab = ((System.Windows.VisualStateGroup)(this.FindName("Tab")));
            this.TabPlayList = ((System.Windows.VisualState)(this.FindName("TabPlayList")));
            this.TabChapter = ((System.Windows.VisualState)(this.FindName("TabChapter")));
            this.PlayListBgColor_01 = ((System.Windows.Shapes.Rectangle)(this.FindName("PlayListBgColor_01")));
            this.PlayListBgColo_02 = ((System.Windows.Shapes.Rectangle)(this.FindName("PlayListBgColo_02")));
            this.Version = ((System.Windows.Controls.StackPanel)(this.FindName("Version")));
            this.VersionText = ((System.Windows.Controls.TextBlock)(this.FindName("VersionText")));
            this.PlayListSettingBtn = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("PlayListSettingBtn")));
        }
    }
}
