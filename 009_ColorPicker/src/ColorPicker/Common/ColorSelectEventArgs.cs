using System;
using System.Windows.Media;

namespace ColorPicker.Common
{
	/// <summary>
	/// Raised by a swatch when it is picked (ColorView.Select).
	/// </summary>
	public delegate void SelectedColor(object sender, ColorSelectEventArgs e);

	/// <summary>
	/// Raised by ColorPickerView with the chosen color.
	/// </summary>
	public delegate void ColorSelectedHandler(Color c);

	public class ColorSelectEventArgs : EventArgs
	{
		private Color _selectedColor;

		public Color SelectedColor => this._selectedColor;

		public ColorSelectEventArgs(Color c)
		{
			this._selectedColor = c;
		}
	}
}
