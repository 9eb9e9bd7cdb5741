// The part of AddChapterMaker that Silverlight's build generates from AddChapterMaker.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class AddChapterMaker : System.Windows.Controls.UserControl
    {
        internal System.Windows.Media.Animation.Storyboard AddChapterFadeOut;
        internal System.Windows.Controls.Grid SeekAddChapterArea;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight;component/View/AddChapterMaker.xaml", System.UriKind.Relative));
            this.AddChapterFadeOut = ((System.Windows.Media.Animation.Storyboard)(this.FindName("AddChapterFadeOut")));
            this.SeekAddChapterArea = ((System.Windows.Controls.Grid)(this.FindName("SeekAddChapterArea")));
        }
    }
}
