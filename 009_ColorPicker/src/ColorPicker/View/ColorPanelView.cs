/*
 * Templated control that shows a title text and a list of color swatches. Title and IsRecent are
 * dependency properties whose change callbacks push values into template parts or items. Template
 * parts only exist after OnApplyTemplate, so the title is refreshed again there to catch values
 * set earlier. AddColor and IsRecentChanged together give every swatch added through AddColor the
 * panel's IsRecent value, whichever is set first.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace ColorPicker.View
{
	public class ColorPanelView : Control
	{
		/// <summary>
		/// Title defaults to an empty string, and each change copies the text into the title part
		/// when that part exists.
		/// </summary>
		public static DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(ColorPanelView), new PropertyMetadata(string.Empty, TitleChanged));

		public static DependencyProperty IsRecentProperty = DependencyProperty.Register("IsRecent", typeof(bool), typeof(ColorPanelView), new PropertyMetadata(false, IsRecentChanged));

		private ObservableCollection<ColorView> _colorsView = new ObservableCollection<ColorView>();

		private TextBlock tbTitle;

		private ItemsControl icColors;

		public string Title
		{
			get
			{
				return (string)this.GetValue(TitleProperty);
			}
			set
			{
				this.SetValue(TitleProperty, value);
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

		public ObservableCollection<ColorView> ColorsView => this._colorsView;

		public ColorPanelView()
		{
            this.tbTitle = null;
            this.icColors = null;
            this._colorsView = new ObservableCollection<ColorView>();
			this.DefaultStyleKey = typeof(ColorPanelView);
		}

		/// <summary>
		/// The sender's type is checked before the cast; any other object is ignored.
		/// </summary>
		private static void TitleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
            ColorPanelView colorPanelView;
            bool flag = !(d is ColorPanelView);
            if (!flag)
            {
                colorPanelView = (d as ColorPanelView);
                flag = (colorPanelView == null);
                if (!flag)
                {
                    colorPanelView.RefreshTitle();
                }
            }
		}

		private static void IsRecentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
            ColorPanelView colorPanelView;
            bool flag = !(d is ColorPanelView);
            if (!flag)
            {
                colorPanelView = (d as ColorPanelView);
                flag = (colorPanelView == null);
                if (!flag)
                {
                    // Only swatches already in the list are updated here; swatches added later get
                    // the value in AddColor.
                    foreach (ColorView colorView in colorPanelView.ColorsView)
                    {
                        colorView.IsRecent = colorPanelView.IsRecent;
                    }
                }
            }
		}

		public override void OnApplyTemplate()
		{
            base.OnApplyTemplate();
            this.tbTitle = (this.GetTemplateChild("tbTitle") as TextBlock);
            this.icColors = (this.GetTemplateChild("icColors") as ItemsControl);
            if (this.icColors != null)
            {
                this.icColors.ItemsSource = this.ColorsView;
            }
            this.RefreshTitle();
		}

		/// <summary>
		/// Null is ignored. Each swatch gets a 1-unit margin on all sides and the panel's current
		/// IsRecent before it joins the list, e.g. with IsRecent true a new swatch arrives already
		/// marked recent.
		/// </summary>
		public void AddColor(ColorView color)
		{
            if (color != null)
            {
                color.Margin = new Thickness(1.0);
                color.IsRecent = this.IsRecent;
                this.ColorsView.Add(color);
            }
		}

		/// <summary>
		/// This does nothing before the template is applied, because tbTitle is null until then.
		/// </summary>
		public void RefreshTitle()
		{
			if (this.tbTitle != null)
			{
                this.tbTitle.Text = this.Title;
			}
		}
	}
}
