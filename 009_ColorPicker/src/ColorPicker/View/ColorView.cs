/*
 * Clickable color swatch that paints its Color into a template rectangle, shows two check marks
 * while selected, and raises Select with the color when pressed. Color and IsSelected changes each
 * redraw through their callbacks, and OnApplyTemplate redraws both once the parts exist. IsRecent
 * is only stored here; no callback or drawing in this class reads it.
 */
using ColorPicker.Common;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

namespace ColorPicker.View
{
	public class ColorView : Button
	{
		public static DependencyProperty ColorProperty = DependencyProperty.Register("Color", typeof(Color), typeof(ColorView), new PropertyMetadata(Colors.White, ColorChanged));

		public static DependencyProperty IsRecentProperty = DependencyProperty.Register("IsRecent", typeof(bool), typeof(ColorView), new PropertyMetadata(false, null));

		public static DependencyProperty IsSelectedProperty = DependencyProperty.Register("IsSelected", typeof(bool), typeof(ColorView), new PropertyMetadata(false, IsSelectedChanged));

		/// <summary>
		/// Select is raised with a ColorSelectEventArgs carrying the swatch's Color, after
		/// IsSelected has been set to true.
		/// </summary>
		[method: MethodImpl(MethodImplOptions.Synchronized)]
		public event SelectedColor Select;

		private Rectangle colorRect;

		private Grid grid;

		private Rectangle checked1;

		private Rectangle checked2;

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

		public bool IsRecent
		{
			get
			{
				return (bool)this.GetValue(IsRecentProperty);
			}
			set
			{
				this.SetValue(IsRecentProperty, value);
			}
		}

		public bool IsSelected
		{
			get
			{
				return (bool)this.GetValue(IsSelectedProperty);
			}
			set
			{
				this.SetValue(IsSelectedProperty, value);
			}
		}

		/// <summary>
		/// This is the text form of the color from Color.ToString, e.g. opaque red gives #FFFF0000.
		/// </summary>
		public string ColorName
		{
			get
			{
				return this.Color.ToString();
			}
		}

		public ColorView()
		{
			this.colorRect = null;
			this.grid = null;
			this.checked1 = null;
			this.checked2 = null;
			this.Select = null;
			this.DefaultStyleKey = typeof(ColorView);
		}

		private static void ColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
            ColorView colorView;
            bool flag = !(d is ColorView);
            if (!flag)
            {
                colorView = (d as ColorView);
                flag = (colorView == null);
                if (!flag)
                {
                    colorView.RefreshColor();
                }
            }
		}

		private static void IsSelectedChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
            ColorView colorView;
            bool flag = !(d is ColorView);
            if (!flag)
            {
                colorView = (d as ColorView);
                flag = (colorView == null);
                if (!flag)
                {
                    colorView.RefreshSelected();
                }
            }
		}

		public override void OnApplyTemplate()
		{
            base.OnApplyTemplate();
            this.colorRect = (this.GetTemplateChild("color") as Rectangle);
            this.checked1 = (this.GetTemplateChild("checked1") as Rectangle);
            this.checked2 = (this.GetTemplateChild("checked2") as Rectangle);
            this.RefreshSelected();
            this.RefreshColor();
		}

		/// <summary>
		/// Selection fires on the press itself, before the button's own Click, which by default
		/// comes on release.
		/// </summary>
		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
		{
			base.OnMouseLeftButtonDown(e);
			this.OnClick();
		}

		private void OnClick()
		{
            // IsSelected is set before Select is raised, so handlers already see the swatch
            // selected with its marks visible. This class only ever sets it to true, never back to
            // false.
            this.IsSelected = true;
            if (this.Select != null)
            {
                this.Select(this, new ColorSelectEventArgs(this.Color));
            }
		}

		/// <summary>
		/// Both steps are skipped while their parts are null, so calls made before the template is
		/// applied have no effect.
		/// </summary>
		public void RefreshColor()
		{
            if (this.colorRect != null)
            {
                this.colorRect.Fill = new SolidColorBrush(this.Color);
            }
			if (this.grid != null && !string.IsNullOrEmpty(this.ColorName))
			{
                ToolTipService.SetToolTip(this.grid, this.ColorName);
			}
		}

		public void RefreshSelected()
		{
			// Both marks must be present; if either part is missing, neither one is changed.
			if (this.checked1 != null && this.checked2 != null)
			{
                this.checked1.Visibility = ((!this.IsSelected) ? Visibility.Collapsed : Visibility.Visible);
                this.checked2.Visibility = ((!this.IsSelected) ? Visibility.Collapsed : Visibility.Visible);
			}
		}
	}
}
