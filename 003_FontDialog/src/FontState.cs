/*
 * Holds one set of WPF font settings (size, color, style, weight, stretch, family and text
 * decorations) as plain get/set properties, starting from 12-point black Arial.
 */
using System.Windows;
using System.Windows.Media;

namespace FontDialog
{
    public class FontState
    {
        /// <summary>
        /// Every setting except decorations gets a default here, so a new instance describes
        /// size-12 black Arial with normal style, weight and stretch.
        /// </summary>
        public FontState() {
            f_fontsize = 12;
            f_fontstyle = FontStyles.Normal;
            f_fontcolor = Colors.Black;
            f_fontweight = FontWeights.Normal;
            f_fontstretch = FontStretches.Normal;
            f_fontfamily = new FontFamily("Arial");
        }

        private double f_fontsize;
        /// <summary>
        /// The setter stores any value unchanged; nothing here rejects zero or negative sizes.
        /// </summary>
        public double FontSize {
            get { return f_fontsize; }
            set { f_fontsize = value; }
        }

        private Color f_fontcolor;
        public Color FontColor {
            get { return f_fontcolor; }
            set { f_fontcolor = value; }
        }

        private FontStyle f_fontstyle;
        public FontStyle FontStyle {
            get { return f_fontstyle; }
            set { f_fontstyle = value; }
        }

        private FontWeight f_fontweight;
        public FontWeight FontWeight {
            get { return f_fontweight; }
            set { f_fontweight = value; }
        }

        private FontStretch f_fontstretch;
        public FontStretch FontStretch {
            get { return f_fontstretch; }
            set { f_fontstretch = value; }
        }

        private FontFamily f_fontfamily;
        public FontFamily FontFamily {
            get { return f_fontfamily; }
            set { f_fontfamily = value; }
        }

        /// <summary>
        /// Never set by the constructor, so FontDecorations stays null until a caller assigns a
        /// collection, and readers must allow for null.
        /// </summary>
        private TextDecorationCollection f_textdecors;
        public TextDecorationCollection FontDecorations {
            get { return f_textdecors; }
            set { f_textdecors = value; }
        }
    }
}
