using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Microsoft.Samples.CustomControls
{
	/// <summary>
	/// Colour picker with one slider per channel (A, R, G, B). Every change of SelectedColor,
	/// from the sliders or from code, raises SelectedColorChanged.
	/// </summary>
	public partial class ColorPicker : UserControl
	{
		public static readonly DependencyProperty SelectedColorProperty = DependencyProperty.Register("SelectedColor", typeof(Color), typeof(ColorPicker), new FrameworkPropertyMetadata(Colors.Black, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, SelectedColorPropertyChanged));

		public static readonly RoutedEvent SelectedColorChangedEvent = EventManager.RegisterRoutedEvent("SelectedColorChanged", RoutingStrategy.Bubble, typeof(RoutedPropertyChangedEventHandler<Color>), typeof(ColorPicker));

		/// <summary>
		/// Set while the sliders are moved to a new SelectedColor, so their changes are not read
		/// back one channel at a time.
		/// </summary>
		private bool settingSliders;

		public Color SelectedColor
		{
			get { return (Color)this.GetValue(SelectedColorProperty); }
			set { this.SetValue(SelectedColorProperty, value); }
		}

		public event RoutedPropertyChangedEventHandler<Color> SelectedColorChanged
		{
			add { this.AddHandler(SelectedColorChangedEvent, value); }
			remove { this.RemoveHandler(SelectedColorChangedEvent, value); }
		}

		public ColorPicker()
		{
			this.InitializeComponent();
			this.SetSliders(this.SelectedColor);
		}

		private static void SelectedColorPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ColorPicker picker = (ColorPicker)d;
			picker.SetSliders((Color)e.NewValue);
			picker.RaiseEvent(new RoutedPropertyChangedEventArgs<Color>((Color)e.OldValue, (Color)e.NewValue, SelectedColorChangedEvent));
		}

		private void SetSliders(Color c)
		{
			this.settingSliders = true;
			this.sldA.Value = c.A;
			this.sldR.Value = c.R;
			this.sldG.Value = c.G;
			this.sldB.Value = c.B;
			this.settingSliders = false;
		}

		private void Slider_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
		{
			if (this.settingSliders)
			{
				return;
			}
			this.SelectedColor = Color.FromArgb((byte)this.sldA.Value, (byte)this.sldR.Value, (byte)this.sldG.Value, (byte)this.sldB.Value);
		}
	}
}
