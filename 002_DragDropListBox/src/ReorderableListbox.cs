/*
 * A list box that shows a floating preview of the selected item while the left button is dragged,
 * and raises a bubbling ItemsReordered event on release. Pressing the button sets IsDragging and
 * dragItemSelected. The first move with the button held stores SelectedIndex and builds a
 * DropPreviewAdorner for that item's container. Later moves place the preview at the pointer and
 * set IsTop near the top edge. Releasing removes the preview and raises the event only if one was
 * built, then resets the state for the next drag.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media.Animation;

namespace DragDropListBox
{
	public class ReorderableListBox : ListBox
	{
		public static readonly DependencyProperty IsDraggingProperty = DependencyProperty.Register("IsDragging", typeof(bool), typeof(ReorderableListBox), null);
		public static readonly DependencyProperty IsTopProperty = DependencyProperty.Register("IsTop", typeof(bool), typeof(ReorderableListBox), new PropertyMetadata(false));

		public bool IsDragging
		{
			get { return (bool)GetValue(IsDraggingProperty); }
			set { SetValue(IsDraggingProperty, value); }
		}

		public bool IsTop
		{
			get { return (bool)GetValue(IsTopProperty); }
			set { SetValue(IsTopProperty, value); }
		}

		/// <summary>
		/// Bubble routing lets handlers on ancestor elements receive the reorder.
		/// </summary>
		public static readonly RoutedEvent ItemsReorderedEvent = EventManager.RegisterRoutedEvent("ItemsReordered", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(ReorderableListBox));

		public event RoutedEventHandler ItemsReordered
		{
			add { AddHandler(ItemsReorderedEvent, value); }
			remove { RemoveHandler(ItemsReorderedEvent, value); }
		}

		protected AdornerLayer adornerLayer;
		protected bool dragItemSelected;
		protected Point dragStartPoint;
		protected int originalItemIndex;
		protected DropPreviewAdorner overlayElement;

		protected override void OnInitialized(EventArgs e)
		{
			base.OnInitialized(e);

			PreviewMouseLeftButtonDown += OnPreviewMouseLeftButtonDown;
			PreviewMouseLeftButtonUp += OnPreviewMouseLeftButtonUp;
			SelectionChanged += OnSelectionChanged;
			PreviewMouseMove += OnPreviewMouseMove;
		}

		private void OnPreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			if (e.ButtonState == MouseButtonState.Pressed)
			{
				dragStartPoint = e.GetPosition(this);
				IsDragging = true;
				dragItemSelected = true;
			}
		}

		private void OnPreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
		{
			if (IsDragging && dragItemSelected)
			{
				IsDragging = false;
				dragItemSelected = false;

				// Nothing is raised unless this drag built a preview adorner. Clearing the adorner
				// and the flag makes the next drag build a new one.
				if (overlayElement != null)
				{
					// adornerLayer is non-null here because building overlayElement went through
					// the caching AdornerLayer getter.
					adornerLayer.Remove(overlayElement);
					overlayElement = null;

					var item = Items[originalItemIndex];

					RaiseEvent(new RoutedEventArgs(ItemsReorderedEvent, this));
				}
				IsDragThumbnailCreated = false;
			}
		}

		private bool IsDragThumbnailCreated { get; set; }


		private void OnPreviewMouseMove(object sender, MouseEventArgs e)
		{
			if (e.LeftButton == MouseButtonState.Pressed)
			{
				if (IsDragging)
				{
					if (!IsDragThumbnailCreated)
					{
						// Read on the first move rather than on the press.
						originalItemIndex = SelectedIndex;

						// With no selection (-1) or no generated container, no preview is built,
						// but the flag set below still stops further attempts for this drag.
						var selectedItem = SelectedIndex < 0 ? null : (ListBoxItem)ItemContainerGenerator.ContainerFromIndex(SelectedIndex);

						if (selectedItem != null)
						{
							overlayElement = new DropPreviewAdorner(this, selectedItem);
							AdornerLayer.Add(overlayElement);
						}

						IsDragThumbnailCreated = true;
					}

					Point position = e.GetPosition(this);
					if (overlayElement != null)
					{
						overlayElement.LeftOffset = position.X;
						overlayElement.TopOffset = position.Y;
					}

					// For example, a pointer at Y = 12 sets IsTop to true, and one at Y = 20 sets
					// it to false.
					if (position.Y < 20)
					{
						IsTop = true;
					}
					else
					{
						IsTop = false;
					}
				}
			}
		}

		private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (IsDragging)
			{
				if (dragItemSelected)
				{
					return;
				}
			}
		}

		public AdornerLayer AdornerLayer
		{
			get
			{
				// The layer is cached after the first successful lookup; GetAdornerLayer returns
				// null when no layer is above this list, and then the next call looks again.
				if (adornerLayer != null)
				{
					return adornerLayer;
				}

				adornerLayer = AdornerLayer.GetAdornerLayer(this);
				return adornerLayer;
			}
		}

		public int OriginalItemIndex
		{
			get
			{
				return originalItemIndex;
			}
			set
			{
				originalItemIndex = value;
			}
		}

		protected override bool IsItemItsOwnContainerOverride(Object item)
		{
			// Items that are already CustomListBoxItem serve as their own containers; all others
			// get a new one from the override below.
			return item is CustomListBoxItem;
		}

		protected override DependencyObject GetContainerForItemOverride()
		{
			return new CustomListBoxItem();
		}
	}

}
