// The part of RemoveChapterMaker that Silverlight's build generates from RemoveChapterMaker.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class RemoveChapterMaker : System.Windows.Controls.UserControl
    {
        internal System.Windows.Media.Animation.Storyboard FadeOut;
        internal System.Windows.Controls.Grid SeekRemoveChapterArea;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight;component/View/RemoveChapterMaker.xaml", System.UriKind.Relative));
            this.FadeOut = ((System.Windows.Media.Animation.Storyboard)(this.FindName("FadeOut")));
            this.SeekRemoveChapterArea = ((System.Windows.Controls.Grid)(this.FindName("SeekRemoveChapterArea")));
        }
    }
}
