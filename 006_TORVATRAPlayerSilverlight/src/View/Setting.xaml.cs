/*
 * Code-behind for a user control that only loads its XAML markup and adds no logic.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class Setting : System.Windows.Controls.UserControl
    {
        public Setting()
        {
            InitializeComponent();
        }
    }
}
