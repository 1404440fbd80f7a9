/*
 * Button that fills a rectangle in its template with a solid brush of its Color, which defaults to
 * white. Color changes redraw through the property callback, and OnApplyTemplate redraws once the
 * rectangle is found, so a color set before the template exists is still shown.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace ColorPicker.View
{
	public class ColorPickerButton : Button
	{
		public static DependencyProperty ColorProperty = DependencyProperty.Register("Color", typeof(Color), typeof(ColorPickerButton), new PropertyMetadata(Colors.White, ColorChanged));

		private Rectangle rect;

		public Color Color
		{
			get
			{
				return (Color)this.GetValue(ColorProperty);
			}
			set
			{
				this.SetValue(ColorProperty, value);
			}
		}

		public ColorPickerButton()
		{
            this.rect = null;
			this.DefaultStyleKey = typeof(ColorPickerButton);
		}

		private static void ColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
            ColorPickerButton colorPickerButton;
            bool flag = !(d is ColorPickerButton);
            if (!flag)
            {
                colorPickerButton = (d as ColorPickerButton);
                flag = (colorPickerButton == null);
                if (!flag)
                {
                    colorPickerButton.RefreshColor();
                }
            }
		}

		public override void OnApplyTemplate()
		{
            base.OnApplyTemplate();
            this.rect = (this.GetTemplateChild("rect") as Rectangle);
            this.RefreshColor();
		}

		public void RefreshColor()
		{
			if (this.rect != null)
			{
                // A new brush is built for every change; the old brush is not modified.
                this.rect.Fill = new SolidColorBrush(this.Color);
			}
		}
	}
}
