/*
 * A list box item container with a bool IsTop dependency property, false by default;
 * ReorderableListBox creates these for items that aren't already one.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace DragDropListBox
{
	public class CustomListBoxItem : ListBoxItem
	{
		public static readonly DependencyProperty IsTopProperty = DependencyProperty.Register("IsTop", typeof(bool), typeof(CustomListBoxItem), new PropertyMetadata(false));

		public bool IsTop
		{
			get { return (bool)GetValue(IsTopProperty); }
			set { SetValue(IsTopProperty, value); }
		}
		protected override void OnInitialized(EventArgs e)
		{
			base.OnInitialized(e);
		}
	}
}
