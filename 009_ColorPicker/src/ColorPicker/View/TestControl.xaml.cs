/*
 * Code-behind for a user control whose only work is loading its markup-defined content.
 */
using System.Windows.Controls;

namespace ColorPicker.View
{
	public partial class TestControl : UserControl
	{
		public TestControl()
		{
			this.InitializeComponent();
		}
	}
}
