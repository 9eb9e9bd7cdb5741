/*
 * Code-behind for a user control that only loads its XAML markup and adds no logic.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class PlayList : System.Windows.Controls.UserControl
    {
        public PlayList()
        {
            InitializeComponent();
        }
    }
}
