// The part of Main that Silverlight's build generates from Main.xaml: a field for each x:Name and
// InitializeComponent, which loads the XAML (embedded in the assembly) and finds the named elements.
namespace TORVATRA.Player.Silverlight.RenmeVo.View
{
    public partial class Main : System.Windows.Controls.UserControl
    {
        internal System.Windows.Controls.Grid LayoutRoot;

        private bool _contentLoaded;

        public void InitializeComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            System.Windows.Application.LoadComponent(this, new System.Uri("/TORVATRA.Player.Silverlight.RenmeVo;component/RenmeVo/View/Main.xaml", System.UriKind.Relative));
            this.LayoutRoot = ((System.Windows.Controls.Grid)(this.FindName("LayoutRoot")));
        }
    }
}
