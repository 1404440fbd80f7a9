using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace FontDialog
{
	/// <summary>
	/// Font dialog: load it with SetPropertiesFromFontState, show it with ShowDialog and, when
	/// that returns true, read the choice with GetFontState.
	/// </summary>
	public partial class FontDialogWindow : Window
	{
		/// <summary>
		/// The state last loaded; values the dialog does not edit (the colour) and values it cannot
		/// show (a family not installed, a weight not listed, a size that is not a positive whole number)
		/// come back from it unchanged.
		/// </summary>
		private FontState state = new FontState();

		public FontDialogWindow()
		{
			this.InitializeComponent();
			this.lbFamily.ItemsSource = Fonts.SystemFontFamilies.OrderBy(f => f.Source).ToList();
			this.lbStyle.ItemsSource = new FontStyle[] { FontStyles.Normal, FontStyles.Italic, FontStyles.Oblique };
			this.lbWeight.ItemsSource = new FontWeight[] { FontWeights.Thin, FontWeights.ExtraLight, FontWeights.Light, FontWeights.Normal, FontWeights.Medium, FontWeights.SemiBold, FontWeights.Bold, FontWeights.ExtraBold, FontWeights.Black, FontWeights.ExtraBlack };
			this.lbStretch.ItemsSource = new FontStretch[] { FontStretches.UltraCondensed, FontStretches.ExtraCondensed, FontStretches.Condensed, FontStretches.SemiCondensed, FontStretches.Normal, FontStretches.SemiExpanded, FontStretches.Expanded, FontStretches.ExtraExpanded, FontStretches.UltraExpanded };
			this.SetPropertiesFromFontState(this.state);
		}

		public void SetPropertiesFromFontState(FontState fs)
		{
			this.state = fs;
			this.lbFamily.SelectedItem = this.lbFamily.Items.Cast<FontFamily>().FirstOrDefault(f => fs.FontFamily != null && f.Source == fs.FontFamily.Source);
			if (this.lbFamily.SelectedItem != null)
			{
				this.lbFamily.ScrollIntoView(this.lbFamily.SelectedItem);
			}
			this.lbStyle.SelectedItem = fs.FontStyle;
			this.lbWeight.SelectedItem = fs.FontWeight;
			this.lbStretch.SelectedItem = fs.FontStretch;
			this.tbSize.Text = fs.FontSize.ToString();
			this.cbUnderline.IsChecked = HasDecoration(fs.FontDecorations, TextDecorationLocation.Underline);
			this.cbStrikethrough.IsChecked = HasDecoration(fs.FontDecorations, TextDecorationLocation.Strikethrough);
			this.UpdatePreview();
		}

		public FontState GetFontState()
		{
			FontState fs = new FontState();
			fs.FontColor = this.state.FontColor;
			fs.FontFamily = (this.lbFamily.SelectedItem as FontFamily) ?? this.state.FontFamily;
			fs.FontStyle = (this.lbStyle.SelectedItem as FontStyle?) ?? this.state.FontStyle;
			fs.FontWeight = (this.lbWeight.SelectedItem as FontWeight?) ?? this.state.FontWeight;
			fs.FontStretch = (this.lbStretch.SelectedItem as FontStretch?) ?? this.state.FontStretch;
			int size;
			fs.FontSize = (int.TryParse(this.tbSize.Text, out size) && size > 0) ? size : this.state.FontSize;
			fs.FontDecorations = new TextDecorationCollection();
			if (this.cbUnderline.IsChecked == true)
			{
				fs.FontDecorations.Add(TextDecorations.Underline);
			}
			if (this.cbStrikethrough.IsChecked == true)
			{
				fs.FontDecorations.Add(TextDecorations.Strikethrough);
			}
			return fs;
		}

		/// <summary>
		/// A null collection counts as no decorations.
		/// </summary>
		private static bool HasDecoration(TextDecorationCollection decorations, TextDecorationLocation location)
		{
			return decorations != null && decorations.Any(d => d.Location == location);
		}

		private void UpdatePreview()
		{
			FontState fs = this.GetFontState();
			this.tbPreview.FontFamily = fs.FontFamily;
			this.tbPreview.FontStyle = fs.FontStyle;
			this.tbPreview.FontWeight = fs.FontWeight;
			this.tbPreview.FontStretch = fs.FontStretch;
			this.tbPreview.FontSize = fs.FontSize;
			this.tbPreview.TextDecorations = fs.FontDecorations;
			this.tbPreview.Foreground = new SolidColorBrush(fs.FontColor);
		}

		private void Preview_Changed(object sender, RoutedEventArgs e)
		{
			// Selection and text changes arrive while the window is still being built.
			if (this.IsInitialized)
			{
				this.UpdatePreview();
			}
		}

		private void OkButton_Click(object sender, RoutedEventArgs e)
		{
			this.DialogResult = true;
		}
	}
}
