// The part of LoginWindow that Silverlight's build generates from LoginWindow.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class LoginWindow : System.Windows.Controls.ChildWindow
    {
        internal System.Windows.Controls.Grid LayoutRoot;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight.EvteNor;component/View/LoginWindow.xaml", System.UriKind.Relative));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
        }
    }
}
