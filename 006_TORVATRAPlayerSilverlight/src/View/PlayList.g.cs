// The part of PlayList that Silverlight's build generates from PlayList.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class PlayList : System.Windows.Controls.UserControl
    {
        internal System.Windows.Controls.Grid LayoutRoot;
        internal System.Windows.VisualStateGroup Tab;
        internal System.Windows.VisualState TabPlaylist;
        internal System.Windows.VisualState TabChapter;
        internal System.Windows.VisualStateGroup PlayListArea1;
        internal System.Windows.VisualState PlayListOFF1;
        internal System.Windows.VisualState PlayListON1;
        internal System.Windows.VisualStateGroup ChapterArea1;
        internal System.Windows.VisualState ChapterOFF1;
        internal System.Windows.VisualState ChapterON1;
        internal System.Windows.Controls.Button PlaylistCtr;
        internal System.Windows.Controls.Button PlaylistOFFCtr;
        internal System.Windows.Controls.Button ChapterCtr;
        internal System.Windows.Controls.Button ChapterOFFCtr;
        internal System.Windows.Controls.Grid PlayListArea;
        internal System.Windows.Controls.StackPanel PlayListOFF;
        internal System.Windows.Controls.StackPanel PlayListEmpty;
        internal System.Windows.Controls.StackPanel PlayListON;
        internal System.Windows.Controls.ListBox playlist;
        internal System.Windows.Controls.Grid ChapterArea;
        internal System.Windows.Controls.StackPanel ChapterOFF;
        internal System.Windows.Controls.StackPanel ChapterContener;
        internal System.Windows.Controls.Button AddChapterBtn;
        internal System.Windows.Controls.StackPanel ChapterON;
        internal System.Windows.Controls.ListBox chapterlist;
        internal System.Windows.Controls.Button ChapterDeleteBtn;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight;component/View/PlayList.xaml", System.UriKind.Relative));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
            this.Tab = ((System.Windows.VisualStateGroup)(this.FindName("Tab")));
            this.TabPlaylist = ((System.Windows.VisualState)(this.FindName("TabPlaylist")));
            this.TabChapter = ((System.Windows.VisualState)(this.FindName("TabChapter")));
            this.PlayListArea1 = ((System.Windows.VisualStateGroup)(this.FindName("PlayListArea1")));
            this.PlayListOFF1 = ((System.Windows.VisualState)(this.FindName("PlayListOFF1")));
            this.PlayListON1 = ((System.Windows.VisualState)(this.FindName("PlayListON1")));
            this.ChapterArea1 = ((System.Windows.VisualStateGroup)(this.FindName("ChapterArea1")));
            this.ChapterOFF1 = ((System.Windows.VisualState)(this.FindName("ChapterOFF1")));
            this.ChapterON1 = ((System.Windows.VisualState)(this.FindName("ChapterON1")));
            this.PlaylistCtr = ((System.Windows.Controls.Button)(this.FindName("PlaylistCtr")));
            this.PlaylistOFFCtr = ((System.Windows.Controls.Button)(this.FindName("PlaylistOFFCtr")));
            this.ChapterCtr = ((System.Windows.Controls.Button)(this.FindName("ChapterCtr")));
            this.ChapterOFFCtr = ((System.Windows.Controls.Button)(this.FindName("ChapterOFFCtr")));
            this.PlayListArea = ((System.Windows.Controls.Grid)(this.FindName("PlayListArea")));
            this.PlayListOFF = ((System.Windows.Controls.StackPanel)(this.FindName("PlayListOFF")));
            this.PlayListEmpty = ((System.Windows.Controls.StackPanel)(this.FindName("PlayListEmpty")));
            this.PlayListON = ((System.Windows.Controls.StackPanel)(this.FindName("PlayListON")));
            this.playlist = ((System.Windows.Controls.ListBox)(this.FindName("playlist")));
            this.ChapterArea = ((System.Windows.Controls.Grid)(this.FindName("ChapterArea")));
            this.ChapterOFF = ((System.Windows.Controls.StackPanel)(this.FindName("ChapterOFF")));
            this.ChapterContener = ((System.Windows.Controls.StackPanel)(this.FindName("ChapterContener")));
            this.AddChapterBtn = ((System.Windows.Controls.Button)(this.FindName("AddChapterBtn")));
            this.ChapterON = ((System.Windows.Controls.StackPanel)(this.FindName("ChapterON")));
            this.chapterlist = ((System.Windows.Controls.ListBox)(this.FindName("chapterlist")));
            this.ChapterDeleteBtn = ((System.Windows.Controls.Button)(this.FindName("ChapterDeleteBtn")));
        }
    }
}
