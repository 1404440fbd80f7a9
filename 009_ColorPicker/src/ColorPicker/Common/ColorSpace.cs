using System;
using System.Windows.Media;

namespace ColorPicker.Common
{
	/// <summary>
	/// Color conversions of the picker: RGB (0..255), CMYK (0..1), HSV (hue in degrees 0..360,
	/// saturation and value 0..1), hex text and the position on the hue strip.
	/// </summary>
	public class ColorSpace
	{
		/// <summary>
		/// HSV form of a color. A component that is undefined for the color (the hue of a grey,
		/// the saturation of black) is NaN.
		/// </summary>
		public struct hsv_color
		{
			public double hue;
			public double sat;
			public double val;
		}

		/// <summary>
		/// Makes the color and gives its CMYK form.
		/// </summary>
		public Color CreateColorFromARGB(int a, int r, int g, int b, ref double c, ref double m, ref double y, ref double k)
		{
			this.ToCmyk(r, g, b, ref c, ref m, ref y, ref k);
			return Color.FromArgb((byte)a, (byte)r, (byte)g, (byte)b);
		}

		/// <summary>
		/// Makes an opaque color from CMYK and gives its RGB form.
		/// </summary>
		public Color CreateColorFromCMYK(double c, double m, double y, double k, ref int r, ref int g, ref int b)
		{
			r = (int)Math.Round(255.0 * (1.0 - c) * (1.0 - k));
			g = (int)Math.Round(255.0 * (1.0 - m) * (1.0 - k));
			b = (int)Math.Round(255.0 * (1.0 - y) * (1.0 - k));
			return Color.FromArgb(255, (byte)r, (byte)g, (byte)b);
		}

		/// <summary>
		/// Makes an opaque color from HSV and gives its RGB and CMYK forms.
		/// </summary>
		public Color ConvertHsvToRgb(float h, float s, float v, ref int r, ref int g, ref int b, ref double c, ref double m, ref double y, ref double k)
		{
			double sector = Math.Floor(h / 60.0);
			double f = h / 60.0 - sector;
			double p = v * (1.0 - s);
			double q = v * (1.0 - f * s);
			double t = v * (1.0 - (1.0 - f) * s);
			double rd, gd, bd;
			switch (((int)sector % 6 + 6) % 6)
			{
				case 0: rd = v; gd = t; bd = p; break;
				case 1: rd = q; gd = v; bd = p; break;
				case 2: rd = p; gd = v; bd = t; break;
				case 3: rd = p; gd = q; bd = v; break;
				case 4: rd = t; gd = p; bd = v; break;
				default: rd = v; gd = p; bd = q; break;
			}
			r = (int)Math.Round(rd * 255.0);
			g = (int)Math.Round(gd * 255.0);
			b = (int)Math.Round(bd * 255.0);
			this.ToCmyk(r, g, b, ref c, ref m, ref y, ref k);
			return Color.FromArgb(255, (byte)r, (byte)g, (byte)b);
		}

		/// <summary>
		/// Gives the saturation and value of an RGB color; the hue is the caller's own.
		/// </summary>
		public void ConvertRGBToHsv(float hue, int r, int g, int b, ref double s, ref double v)
		{
			hsv_color hsv = this.ToHsv(r, g, b);
			s = hsv.sat;
			v = hsv.val;
		}

		/// <summary>
		/// Color at a position on the hue strip: 0..1530 in six steps of 255, red, yellow, green,
		/// cyan, blue, magenta and back to red.
		/// </summary>
		public Color GetColorFromPosition(int position)
		{
			byte up = (byte)(position % 255);
			byte down = (byte)(255 - up);
			switch (position / 255)
			{
				case 0: return Color.FromArgb(255, 255, up, 0);
				case 1: return Color.FromArgb(255, down, 255, 0);
				case 2: return Color.FromArgb(255, 0, 255, up);
				case 3: return Color.FromArgb(255, 0, down, 255);
				case 4: return Color.FromArgb(255, up, 0, 255);
				case 5: return Color.FromArgb(255, 255, 0, down);
				default: return Color.FromArgb(255, 255, 0, 0);
			}
		}

		public hsv_color GetHueFromColor(Color c)
		{
			return this.ToHsv(c.R, c.G, c.B);
		}

		/// <summary>
		/// "#RRGGBB"; the alpha is left out.
		/// </summary>
		public string GetHexCode(Color c)
		{
			return string.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B);
		}

		private hsv_color ToHsv(int r, int g, int b)
		{
			double max = Math.Max(r, Math.Max(g, b));
			double min = Math.Min(r, Math.Min(g, b));
			double delta = max - min;
			hsv_color hsv = new hsv_color();
			// 0 / 0 gives NaN: a grey has no hue, black no saturation.
			if (max == r)
			{
				hsv.hue = 60.0 * ((g - b) / delta);
			}
			else if (max == g)
			{
				hsv.hue = 60.0 * ((b - r) / delta + 2.0);
			}
			else
			{
				hsv.hue = 60.0 * ((r - g) / delta + 4.0);
			}
			if (hsv.hue < 0)
			{
				hsv.hue += 360.0;
			}
			hsv.sat = delta / max;
			hsv.val = max / 255.0;
			return hsv;
		}

		/// <summary>
		/// Black has no defined C, M and Y; they are given as 0.
		/// </summary>
		private void ToCmyk(int r, int g, int b, ref double c, ref double m, ref double y, ref double k)
		{
			double max = Math.Max(r, Math.Max(g, b));
			k = 1.0 - max / 255.0;
			if (max == 0)
			{
				c = 0;
				m = 0;
				y = 0;
				return;
			}
			c = (max - r) / max;
			m = (max - g) / max;
			y = (max - b) / max;
		}
	}
}
