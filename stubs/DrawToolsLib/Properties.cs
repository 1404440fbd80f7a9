// Stand-in for the outside library DrawToolsLib (not available), written from its callers.
// Plain copies of the graphics and of the canvas background, for the clipboard, undo and the
// XML files written by DrawingCanvas.Save / SaveDrawCanwasBackground (XmlSerializer).
using System.Collections.Generic;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;
using System.Xml.Serialization;

namespace DrawToolsLib
{
    [XmlInclude(typeof(PropertiesGraphicsShape)), XmlInclude(typeof(PropertiesGraphicsImage))]
    public abstract class PropertiesGraphicsBase
    {
        public int Id { get; set; }
        public bool IsSelected { get; set; }
        public double LineWidth { get; set; }
        public Color ObjectColor { get; set; }
        public Color ObjectFillColor { get; set; }
        public double RotateAngle { get; set; }
        public double ScaleX { get; set; } = 1;
        public double ScaleY { get; set; } = 1;
        public double Opacity { get; set; } = 1;
        public double Left { get; set; }
        public double Top { get; set; }
        public double Right { get; set; }
        public double Bottom { get; set; }

        [XmlIgnore]
        public Brush Fill { get; set; }

        // the gradient fill as XAML in the files
        public string FillXaml
        {
            get { return Fill == null ? null : XamlWriter.Save(Fill); }
            set { Fill = value == null ? null : (Brush)XamlReader.Parse(value); }
        }

        public abstract GraphicsBase CreateGraphics(DrawingCanvas canvas);
    }

    // Every graphic of this library except the image; Kind names its class.
    public class PropertiesGraphicsShape : PropertiesGraphicsBase
    {
        public string Kind { get; set; }
        public int Sides { get; set; }
        public List<Point> Points { get; set; }
        public PolyLineTipType Tip { get; set; }
        public string Text { get; set; }
        public string TextFontFamilyName { get; set; }
        public double TextFontSize { get; set; }
        public string TextFontStyle { get; set; }
        public string TextFontWeight { get; set; }
        public string TextFontStretch { get; set; }
        public Color StrokeColor { get; set; }
        public double StrokeThickness { get; set; }

        public override GraphicsBase CreateGraphics(DrawingCanvas canvas)
        {
            var g = (GraphicsBase)System.Activator.CreateInstance(typeof(GraphicsBase).Assembly.GetType("DrawToolsLib." + Kind));
            g.LoadFrom(this);
            g.RefreshDrawing();
            return g;
        }
    }

    public class PropertiesGraphicsImage : PropertiesGraphicsBase
    {
        [XmlIgnore]
        public ImageSource ObjectFillImage { get; set; }

        public override GraphicsBase CreateGraphics(DrawingCanvas canvas)
        {
            var g = new GraphicsImage();
            g.LoadFrom(this);
            g.RefreshDrawing();
            return g;
        }
    }

    // The canvas background as the fill tools left it.
    public class PropertiesDrawCanvas
    {
        public bool GradientFillEnable { get; set; }
        public Color ObjectFillColor { get; set; }
        public string GradientBrush { get; set; } // XAML
    }
}
