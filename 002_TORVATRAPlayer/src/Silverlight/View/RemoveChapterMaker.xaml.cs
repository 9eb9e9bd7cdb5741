/*
 * Code-behind for a user control; the constructor only loads its XAML-defined layout.
 */
using System.Windows.Controls;

namespace TORVATRA.Player.Silverlight.View
{
    public partial class RemoveChapterMaker : UserControl 
    {
        public RemoveChapterMaker()
        {
            InitializeComponent();
        }
    }
}
