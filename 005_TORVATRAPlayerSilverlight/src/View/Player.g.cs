// The part of Player that Silverlight's build generates from Player.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class Player : System.Windows.Controls.UserControl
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
        internal System.Windows.VisualStateGroup PlayList;
        internal System.Windows.VisualState PlayListVisible;
        internal System.Windows.VisualState PlayListCollased;
        internal System.Windows.VisualStateGroup Setting;
        internal System.Windows.VisualState SettingVisible;
        internal System.Windows.VisualState SettingCollased;
        internal System.Windows.VisualStateGroup AddChapter;
        internal System.Windows.VisualState AddChapterVisible;
        internal System.Windows.VisualState AddChapterCollased;
        internal System.Windows.VisualStateGroup RemoveChapter;
        internal System.Windows.VisualState RemoveChapterVisible;
        internal System.Windows.VisualState RemoveChapterCollased;
        internal System.Windows.Controls.Grid all;
        internal System.Windows.Shapes.Rectangle background;
        internal Microsoft.Web.Media.SmoothStreaming.SmoothStreamingMediaElement mediaElement;
        internal System.Windows.Controls.Label focus_label;
        internal System.Windows.Controls.TextBlock licensing_text;
        internal System.Windows.Controls.TextBlock buffering_text;
        internal System.Windows.Controls.TextBlock mediaopen_text;
        internal System.Windows.Controls.TextBlock communicating_text;
        internal TORVATRA.Player.Silverlight.View.PlayList PlayListWindow;
        internal TORVATRA.Player.Silverlight.View.Setting SettingWindow;
        internal System.Windows.Controls.Border TitleContener;
        internal System.Windows.Controls.Grid TitleGrid;
        internal System.Windows.Controls.StackPanel PlayerTitleContener;
        internal System.Windows.Controls.StackPanel PlayerInfoContener;
        internal System.Windows.Controls.Primitives.ToggleButton PlayListBtn;
        internal System.Windows.Controls.Primitives.ToggleButton SettingBtn;
        internal System.Windows.Controls.Border CtrContenerBox;
        internal System.Windows.Controls.Grid CtrContener;
        internal System.Windows.Controls.StackPanel ChapterContener;
        internal System.Windows.Controls.Grid SeekAddChapterArea;
        internal System.Windows.Controls.Grid SeekRemoveChapterArea;
        internal TORVATRA.Player.Silverlight.Control.SeekBarSlider SeekBar;
        internal System.Windows.Shapes.Rectangle Barline;
        internal System.Windows.Controls.Grid SeekTimerArea;
        internal System.Windows.Controls.Button PrevCtr;
        internal System.Windows.Controls.Button PrevLongSkipCtr;
        internal System.Windows.Controls.Button PrevShortSkipCtr;
        internal System.Windows.Controls.Primitives.ToggleButton PlayPauseButton;
        internal System.Windows.Controls.Button NextShortSkipCtr;
        internal System.Windows.Controls.Button NextLongSkipCtr;
        internal System.Windows.Controls.Button NextCtr;
        internal System.Windows.Controls.TextBlock CurrentTimeElement;
        internal System.Windows.Controls.StackPanel PlayerSettingContener;
        internal TORVATRA.Player.Silverlight.Control.VolumeButton volumeButton;
        internal System.Windows.Controls.Primitives.ToggleButton fullScreenToggle;
        internal System.Windows.Controls.ToolTip fullScreenToggleToolTip;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight.EvteNor;component/View/Player.xaml", System.UriKind.Relative));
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
            this.PlayList = ((System.Windows.VisualStateGroup)(this.FindName("PlayList")));
            this.PlayListVisible = ((System.Windows.VisualState)(this.FindName("PlayListVisible")));
            this.PlayListCollased = ((System.Windows.VisualState)(this.FindName("PlayListCollased")));
            this.Setting = ((System.Windows.VisualStateGroup)(this.FindName("Setting")));
            this.SettingVisible = ((System.Windows.VisualState)(this.FindName("SettingVisible")));
            this.SettingCollased = ((System.Windows.VisualState)(this.FindName("SettingCollased")));
            this.AddChapter = ((System.Windows.VisualStateGroup)(this.FindName("AddChapter")));
            this.AddChapterVisible = ((System.Windows.VisualState)(this.FindName("AddChapterVisible")));
            this.AddChapterCollased = ((System.Windows.VisualState)(this.FindName("AddChapterCollased")));
            this.RemoveChapter = ((System.Windows.VisualStateGroup)(this.FindName("RemoveChapter")));
            this.RemoveChapterVisible = ((System.Windows.VisualState)(this.FindName("RemoveChapterVisible")));
            this.RemoveChapterCollased = ((System.Windows.VisualState)(this.FindName("RemoveChapterCollased")));
            this.all = ((System.Windows.Controls.Grid)(this.FindName("all")));
            this.background = ((System.Windows.Shapes.Rectangle)(this.FindName("background")));
            this.mediaElement = ((Microsoft.Web.Media.SmoothStreaming.SmoothStreamingMediaElement)(this.FindName("mediaElement")));
            this.focus_label = ((System.Windows.Controls.Label)(this.FindName("focus_label")));
            this.licensing_text = ((System.Windows.Controls.TextBlock)(this.FindName("licensing_text")));
            this.buffering_text = ((System.Windows.Controls.TextBlock)(this.FindName("buffering_text")));
            this.mediaopen_text = ((System.Windows.Controls.TextBlock)(this.FindName("mediaopen_text")));
            this.communicating_text = ((System.Windows.Controls.TextBlock)(this.FindName("communicating_text")));
            this.PlayListWindow = ((TORVATRA.Player.Silverlight.View.PlayList)(this.FindName("PlayListWindow")));
            this.SettingWindow = ((TORVATRA.Player.Silverlight.View.Setting)(this.FindName("SettingWindow")));
            this.TitleContener = ((System.Windows.Controls.Border)(this.FindName("TitleContener")));
            this.TitleGrid = ((System.Windows.Controls.Grid)(this.FindName("TitleGrid")));
            this.PlayerTitleContener = ((System.Windows.Controls.StackPanel)(this.FindName("PlayerTitleContener")));
            this.PlayerInfoContener = ((System.Windows.Controls.StackPanel)(this.FindName("PlayerInfoContener")));
            this.PlayListBtn = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("PlayListBtn")));
            this.SettingBtn = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("SettingBtn")));
            this.CtrContenerBox = ((System.Windows.Controls.Border)(this.FindName("CtrContenerBox")));
            this.CtrContener = ((System.Windows.Controls.Grid)(this.FindName("CtrContener")));
            this.ChapterContener = ((System.Windows.Controls.StackPanel)(this.FindName("ChapterContener")));
            this.SeekAddChapterArea = ((System.Windows.Controls.Grid)(this.FindName("SeekAddChapterArea")));
            this.SeekRemoveChapterArea = ((System.Windows.Controls.Grid)(this.FindName("SeekRemoveChapterArea")));
            this.SeekBar = ((TORVATRA.Player.Silverlight.Control.SeekBarSlider)(this.FindName("SeekBar")));
            this.Barline = ((System.Windows.Shapes.Rectangle)(this.FindName("Barline")));
            this.SeekTimerArea = ((System.Windows.Controls.Grid)(this.FindName("SeekTimerArea")));
            this.PrevCtr = ((System.Windows.Controls.Button)(this.FindName("PrevCtr")));
            this.PrevLongSkipCtr = ((System.Windows.Controls.Button)(this.FindName("PrevLongSkipCtr")));
            this.PrevShortSkipCtr = ((System.Windows.Controls.Button)(this.FindName("PrevShortSkipCtr")));
            this.PlayPauseButton = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("PlayPauseButton")));
            this.NextShortSkipCtr = ((System.Windows.Controls.Button)(this.FindName("NextShortSkipCtr")));
            this.NextLongSkipCtr = ((System.Windows.Controls.Button)(this.FindName("NextLongSkipCtr")));
            this.NextCtr = ((System.Windows.Controls.Button)(this.FindName("NextCtr")));
            this.CurrentTimeElement = ((System.Windows.Controls.TextBlock)(this.FindName("CurrentTimeElement")));
            this.PlayerSettingContener = ((System.Windows.Controls.StackPanel)(this.FindName("PlayerSettingContener")));
            this.volumeButton = ((TORVATRA.Player.Silverlight.Control.VolumeButton)(this.FindName("volumeButton")));
            this.fullScreenToggle = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("fullScreenToggle")));
            this.fullScreenToggleToolTip = ((System.Windows.Controls.ToolTip)(this.FindName("fullScreenToggleToolTip")));
        }
    }
}
