// The part of Welcome that Silverlight's build generates from Welcome.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class Welcome : System.Windows.Controls.UserControl
    {
        internal System.Windows.Controls.Grid LayoutRoot;
        internal System.Windows.VisualStateGroup PlayListOFF1;
        internal System.Windows.VisualState PlayListOFFVisible;
        internal System.Windows.VisualState PlayListOFFCollased;
        internal System.Windows.VisualStateGroup PlayListON1;
        internal System.Windows.VisualState PlayListONVisible;
        internal System.Windows.VisualState PlayListONCollased;
        internal System.Windows.Controls.Grid PlayListOFF;
        internal System.Windows.Controls.Primitives.ToggleButton PlaylistChangeBtn;
        internal System.Windows.Controls.Grid PlayListEmpty;
        internal System.Windows.Controls.Grid PlayListON;
        internal System.Windows.Controls.ListBox playlist;
        internal System.Windows.Controls.Grid Drag;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight;component/View/Welcome.xaml", System.UriKind.Relative));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
            this.PlayListOFF1 = ((System.Windows.VisualStateGroup)(this.FindName("PlayListOFF1")));
            this.PlayListOFFVisible = ((System.Windows.VisualState)(this.FindName("PlayListOFFVisible")));
            this.PlayListOFFCollased = ((System.Windows.VisualState)(this.FindName("PlayListOFFCollased")));
            this.PlayListON1 = ((System.Windows.VisualStateGroup)(this.FindName("PlayListON1")));
            this.PlayListONVisible = ((System.Windows.VisualState)(this.FindName("PlayListONVisible")));
            this.PlayListONCollased = ((System.Windows.VisualState)(this.FindName("PlayListONCollased")));
            this.PlayListOFF = ((System.Windows.Controls.Grid)(this.FindName("PlayListOFF")));
            this.PlaylistChangeBtn = ((System.Windows.Controls.Primitives.ToggleButton)(this.FindName("PlaylistChangeBtn")));
            this.PlayListEmpty = ((System.Windows.Controls.Grid)(this.FindName("PlayListEmpty")));
            this.PlayListON = ((System.Windows.Controls.Grid)(this.FindName("PlayListON")));
            this.playlist = ((System.Windows.Controls.ListBox)(this.FindName("playlist")));
            this.Drag = ((System.Windows.Controls.Grid)(this.FindName("Drag")));
        }
    }
}
