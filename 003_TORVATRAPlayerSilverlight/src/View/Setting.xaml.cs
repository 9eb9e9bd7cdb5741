/*
 * Code-behind for the settings view; it only loads the view's XAML.
 */
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

using Microsoft.Web.Media.SmoothStreaming;


namespace TORVATRA.Player.Silverlight.View
{
    public partial class Setting : UserControl
    {
        public Setting()
        {
            // Creates the controls declared in Setting.xaml.
            InitializeComponent();
        }
    }
}
