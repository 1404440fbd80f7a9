using ColorPicker.Common;
using Xunit;

namespace CSharpTests
{
    // Only ConvertRGBToHsv is tested: every other ColorSpace conversion takes or returns
    // System.Windows.Media.Color, which lives in PresentationCore and does not load under Mono.
    public class ColorSpaceTests
    {
        [Fact]
        public void ConvertRGBToHsv_GivesSaturationAndValue_BlackHasNoSaturation()
        {
            var cs = new ColorSpace();
            double s = 0, v = 0;

            cs.ConvertRGBToHsv(0, 255, 0, 0, ref s, ref v);
            Assert.Equal(1.0, s);
            Assert.Equal(1.0, v);

            cs.ConvertRGBToHsv(0, 255, 255, 255, ref s, ref v);
            Assert.Equal(0.0, s);
            Assert.Equal(1.0, v);

            cs.ConvertRGBToHsv(0, 102, 51, 0, ref s, ref v);
            Assert.Equal(1.0, s);
            Assert.Equal(0.4, v, 6);

            cs.ConvertRGBToHsv(0, 200, 100, 150, ref s, ref v);
            Assert.Equal(0.5, s, 6);

            // Undefined for black; the picker leaves its selectors where they are on NaN.
            cs.ConvertRGBToHsv(0, 0, 0, 0, ref s, ref v);
            Assert.True(double.IsNaN(s));
            Assert.Equal(0.0, v);
        }
    }
}
