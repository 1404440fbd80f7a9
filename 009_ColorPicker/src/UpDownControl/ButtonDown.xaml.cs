/*
 * Wraps one inner button and passes each of its clicks on as this control's own Click event, with
 * the control as sender and empty arguments.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace UpDownControl
{
	public partial class ButtonDown : UserControl
	{
		[method: MethodImpl(MethodImplOptions.Synchronized)]
		public event EventHandler Click;

		public ButtonDown()
		{
			this.InitializeComponent();
		}

		private void btnDown_Click(object sender, RoutedEventArgs e)
		{
			if (this.Click != null)
			{
				this.Click(this, EventArgs.Empty);
			}
		}
	}
}
