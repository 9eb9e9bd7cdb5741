/*
 * Code-behind for a Silverlight user control; this part only loads the control's XAML-defined
 * content when it is constructed.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace TORVATRA.Player.Silverlight.View
{
	public partial class AddChapterMaker : UserControl
	{
		public AddChapterMaker()
		{
			// Required to initialize variables
			InitializeComponent();
		}
	}
}
