// The part of LODViewer that Silverlight's build generates from LODViewer.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class LODViewer : System.Windows.Controls.UserControl
    {
        internal System.Windows.Media.Animation.Storyboard CtrlBarFadeIn;
        internal System.Windows.Media.Animation.Storyboard CtrlBarFadeOut;
        internal System.Windows.Media.Animation.Storyboard licensing_animation;
        internal System.Windows.Media.Animation.Storyboard buffering_animation;
        internal System.Windows.Media.Animation.Storyboard mediaopen_animation;
        internal System.Windows.Media.Animation.Storyboard communicating_animation;
        internal System.Windows.Controls.Grid LayoutRoot;
        internal System.Windows.VisualStateGroup Screen;
        internal System.Windows.VisualState Nomal;
        internal System.Windows.VisualState Full;
        internal System.Windows.VisualStateGroup Setting;
        internal System.Windows.VisualState SettingVisible;
        internal System.Windows.VisualState SettingCollased;
        internal System.Windows.Controls.Grid all;
        internal System.Windows.Shapes.Rectangle background;
        internal Microsoft.Web.Media.SmoothStreaming.SmoothStreamingMediaElement mediaElement;
        internal System.Windows.Controls.Label focus_label;
        internal System.Windows.Controls.TextBlock licensing_text;
        internal System.Windows.Controls.TextBlock buffering_text;
        internal System.Windows.Controls.TextBlock mediaopen_text;
        internal System.Windows.Controls.TextBlock communicating_text;
        internal System.Windows.Controls.TextBlock error_login;
        internal System.Windows.Controls.TextBlock local_read_error;
        internal System.Windows.Controls.TextBlock watermark;
        internal TORVATRA.Player.Silverlight.View.Setting SettingWindow;
        internal System.Windows.Controls.StackPanel InfoContener;
        internal System.Windows.Controls.Border Precaution;
        internal System.Windows.Controls.Border TitleContener;
        internal System.Windows.Controls.Border CtrContenerBox;
        internal System.Windows.Controls.Grid CtrContener;
        internal System.Windows.Controls.StackPanel PlayerSettingContener;
        internal System.Windows.Controls.ComboBox CamComboCtrl;
        internal System.Windows.Controls.Button CtrBitrate;
        internal System.Windows.Controls.ToolTip bpstip;
        internal TORVATRA.Player.Silverlight.Control.VolumeButton volumeButton;
        internal System.Windows.Controls.Primitives.ToggleButton fullScreenToggle;
        internal System.Windows.Controls.ToolTip fullScreenToggleToolTip;
        internal System.Windows.Controls.Primitives.ToggleButton SettingBtn;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight.RenmeVo;component/View/LODViewer.xaml", System.UriKind.Relative));
            this.CtrlBarFadeIn = ((System.Windows.Media.Animation.Storyboard)(this.FindName("CtrlBarFadeIn")));
            this.CtrlBarFadeOut = ((System.Windows.Media.Animation.Storyboard)(this.FindName("CtrlBarFadeOut")));
            this.licensing_animation = ((System.Windows.Media.Animation.Storyboard)(this.FindName("licensing_animation")));
            this.buffering_animation = ((System.Windows.Media.Animation.Storyboard)(this.FindName("buffering_animation")));
            this.mediaopen_animation = ((System.Windows.Media.Animation.Storyboard)(this.FindName("mediaopen_animation")));
            this.communicating_animation = ((System.Windows.Media.Animation.Storyboard)(this.FindName("communicating_animation")));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
            this.Screen = ((System.Windows.VisualStateGroup)(this.FindName("Screen")));
            this.Nomal = ((System.Windows.VisualState)(this.FindName("Nomal")));
            this.Full = ((System.Windows.VisualState)(this.FindName("Full")));
            this.Setting = ((System.Windows.VisualStateGroup)(this.FindName("Setting")));
            this.SettingVisible = ((System.Windows.VisualState)(this.FindName("SettingVisible")));
            this.SettingCollased = ((System.Windows.VisualState)(this.FindName("SettingCollased")));
            this.all = ((System.Windows.Controls.Grid)(this.FindName("all")));
            this.background = ((System.Windows.Shapes.Rectangle)(this.FindName("background")));
            this.mediaElement = ((Microsoft.Web.Media.SmoothStreaming.SmoothStreamingMediaElement)(this.FindName("mediaElement")));
            this.focus_label = ((System.Windows.Controls.Label)(this.FindName("focus_label")));
            this.licensing_text = ((System.Windows.Controls.TextBlock)(this.FindName("licensing_text")));
            this.buffering_text = ((System.Windows.Controls.TextBlock)(this.FindName("buffering_text")));
            this.mediaopen_text = ((System.Windows.Controls.TextBlock)(this.FindName("mediaopen_text")));
            this.communicating_text = ((System.Windows.Controls.TextBlock)(this.FindName("communicating_text")));
            this.error_login = ((System.Windows.Controls.TextBlock)(this.FindName("error_login")));
            this.local_read_error = ((System.Windows.Controls.TextBlock)(this.FindName("local_read_error")));
            this.watermark = ((System.Windows.Controls.TextBlock)(this.FindName("watermark")));
            this.SettingWindow = ((TORVATRA.Player.Silverlight.View.Setting)(this.FindName("SettingWindow")));
            this.InfoContener = ((System.Windows.Controls.StackPanel)(this.FindName("InfoContener")));
            this.Precaution = ((System.Windows.Controls.Border)(this.FindName("Precaution")));
            this.TitleContener = ((System.Windows.Controls.Border)(this.FindName("TitleContener")));
            this.CtrContenerBox = ((System.Windows.Controls.Border)(this.FindName("CtrContenerBox")));
            this.CtrContener = ((System.Windows.Controls.Grid)(this.FindName("CtrContener")));
            this.PlayerSettingContener = ((System.Windows.Controls.StackPanel)(this.FindName("PlayerSettingContener")));
            this.CamComboCtrl = ((System.Windows.Controls.ComboBox)(this.FindName("CamComboCtrl")));
            this.CtrBitrate = ((System.Windows.Controls.Button)(this.FindName("CtrBitrate")));
            this.bpstip = ((System.Windows.Controls.ToolTip)(this.FindName("bpstip")));
            this.volumeButton = ((TORVATRA.Player.Silverlight.Control.VolumeButton)(this.FindName("volumeButton")));
            this.fullScreenToggle = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("fullScreenToggle")));
            this.fullScreenToggleToolTip = ((System.Windows.Controls.ToolTip)(this.FindName("fullScreenToggleToolTip")));
            this.SettingBtn = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("SettingBtn")));
        }
    }
}
