/*
 * Builds the child window's view and sets its data context to an InformationViewModel given the
 * local player info and this window itself.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class InformationWindow : ChildWindow
    {
        public InformationWindow(LocalPlayerInfo localPlayerInfo)
        {
            InitializeComponent();

            this.DataContext = new InformationViewModel(localPlayerInfo,this);
        }

    }
}
