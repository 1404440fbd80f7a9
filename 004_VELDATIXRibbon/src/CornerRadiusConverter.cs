/*
 * A converter that takes a CornerRadius and zeroes some of its corners according to the converter
 * parameter string. ConvertBack applies the same change rather than reversing it.
 */
using System;
using System.Windows.Data;
using System.Windows;
using System.Runtime.CompilerServices;

namespace VELDATIX.Ribbon
{
    public class CornerRadiusConverter : IValueConverter
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return CornerRadius(value, parameter);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return CornerRadius(value, parameter);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static object CornerRadius(object value, object parameter)
        {
            // The value must be a boxed CornerRadius and the parameter must not be null; otherwise
            // the cast or ToString throws.
            CornerRadius cr = (CornerRadius)value;
            string ParameterStr = parameter.ToString();
            // The constructor order is TopLeft, TopRight, BottomRight, BottomLeft. For example,
            // (4,4,4,4) with "First" becomes (4,4,0,0), with "End" becomes (4,0,0,4) and with
            // "Only" becomes (0,4,4,0). Matching is case-sensitive, and any other text returns the
            // radius unchanged.
            switch (ParameterStr)
            {
                case "First":
                    {
                        cr = new CornerRadius(cr.TopLeft, cr.TopRight, 0, 0);
                        break;
                    }
                case "Middle":
                    {
                        cr = new CornerRadius(0, 0, cr.BottomRight, cr.BottomLeft);
                        break;
                    }
                case "End":
                    {
                        cr = new CornerRadius(cr.TopLeft, 0, 0, cr.BottomLeft);
                        break;
                    }
                case "Only":
                    {
                        cr = new CornerRadius(0, cr.TopRight, cr.BottomRight, 0);
                        break;
                    }

                default:
                    break;
            }
            return cr;
        }
    }
}
