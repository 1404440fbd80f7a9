/*
 * Draws a floating copy of one element over another as a drag preview. The constructor fills a
 * rectangle, sized to the copied element's rendered size, with a brush of that element and pulses
 * the brush's opacity. The layout overrides measure and arrange that rectangle as the adorner's
 * single visual child. Setting LeftOffset or TopOffset asks the adorner layer to update, which
 * reapplies GetDesiredTransform and shifts the preview by those offsets.
 */
using System;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;

namespace DragDropListBox
{
	public class DropPreviewAdorner : Adorner
	{
		Rectangle child;

		// Initialize the DropPreviewAdorner. This adorner extends Adorner,
		// which is a base class that has capabilities for making an
		// element appear to float on top of
		// another element. In this example, the adorner is used to 
		// render a visual cue for dragging.
		public DropPreviewAdorner(UIElement adornedElement, UIElement adorningElement)
			 : base(adornedElement)
		{
			// A visual brush paints the element's appearance, so the element itself stays where it
			// is in the list.
			VisualBrush brush = new VisualBrush(adorningElement);
			child = new Rectangle();
			child.Width = adorningElement.RenderSize.Width;
			child.Height = adorningElement.RenderSize.Height;
			child.Fill = brush;

			// Not hit-testable, so mouse input passes through the preview to the list below it.
			child.IsHitTestVisible = false;
			// Opacity runs from 0.5 to 1.0 over one second, reverses, and repeats forever.
			DoubleAnimation animation = new DoubleAnimation(0.5, 1.0, new Duration(TimeSpan.FromSeconds(1)));
			animation.AutoReverse = true;
			animation.RepeatBehavior = RepeatBehavior.Forever;
			brush.BeginAnimation(Brush.OpacityProperty, animation);

		}

		protected override Size ArrangeOverride(Size finalSize)
		{
			child.Arrange(new Rect(finalSize));
			return finalSize;
		}

		public override GeneralTransform GetDesiredTransform(GeneralTransform transform)
		{

			GeneralTransformGroup result = new GeneralTransformGroup();
			result.Children.Add(base.GetDesiredTransform(transform));
			// The offset translation is applied after the base transform.
			result.Children.Add(new TranslateTransform(LeftOffset, TopOffset));
			return result;
		}

		protected override Visual GetVisualChild(int index) { return child; }

		protected override Size MeasureOverride(Size constraint)
		{
			child.Measure(constraint);
			return child.DesiredSize;
		}

		private void UpdatePosition()
		{
			// With no parent layer the new offset is only stored and takes effect at the next
			// layout pass.
			AdornerLayer adornerLayer = this.Parent as AdornerLayer;
			if (adornerLayer != null)
			{
				adornerLayer.Update(this.AdornedElement);
			}
		}

		double leftOffset;
		public double LeftOffset
		{
			get
			{
				return this.leftOffset;
			}
			set
			{
				this.leftOffset = value;
				this.UpdatePosition();
			}

		}

		double topOffset;

		public double TopOffset
		{
			get
			{
				return this.topOffset;
			}
			set
			{
				this.topOffset = value;
				this.UpdatePosition();
			}
		}

		protected override int VisualChildrenCount
		{
			get
			{
				return 1;
			}

		}
	}
}
