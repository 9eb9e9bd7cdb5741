// The part of LoginWindow that Silverlight's build generates from LoginWindow.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.View
{
    public partial class LoginWindow : System.Windows.Controls.ChildWindow
    {
        internal System.Windows.Controls.Grid LayoutRoot;
        internal System.Windows.Controls.TextBox IDBox;
        internal System.Windows.Controls.PasswordBox PasswordBox;
        internal System.Windows.Controls.Button OKButton;
        internal System.Windows.Controls.Button CloseButton;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight.EvteNor;component/View/LoginWindow.xaml", System.UriKind.Relative));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
            this.IDBox = ((System.Windows.Controls.TextBox)(this.FindName("IDBox")));
            this.PasswordBox = ((System.Windows.Controls.PasswordBox)(this.FindName("PasswordBox")));
            this.OKButton = ((System.Windows.Controls.Button)(this.FindName("OKButton")));
            this.CloseButton = ((System.Windows.Controls.Button)(this.FindName("CloseButton")));
        }
    }
}
