// Stand-in for the outside library DrawToolsLib (not available), written from its callers.
// The graphics drawn on a DrawingCanvas: each one is a DrawingVisual that draws its own shape,
// its selection frame and handles, turns and flips itself around its centre (RotateAngle,
// ScaleX, ScaleY), and copies itself into a Properties* object for the clipboard, undo and XML.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace DrawToolsLib
{
    /// <summary>
    /// A new graphic takes its Id from a static counter, gets its line width and colours from
    /// Begin, then Start places its first point and each Extend follows the drawing drag. Every
    /// change to colour, selection, handles or position ends in RefreshDrawing, which redraws the
    /// shape and, when selected, the dashed frame and handles. It then rebuilds the Transform as a
    /// scale followed by a turn, both about the centre of Bounds, so setting RotateAngle, ScaleX or
    /// ScaleY shows only after the next refresh. Hit tests (HandleAt, Contains) map canvas points
    /// back through the inverse of that Transform. SaveTo and LoadFrom copy fields into and out of
    /// Properties objects, with each subclass adding its own.
    /// </summary>
    public abstract class GraphicsBase : DrawingVisual
    {
        static int lastId;
        protected double graphicsLineWidth = 1;
        protected Color graphicsObjectColor = Colors.Black;
        protected Color graphicsObjectFillColor = Colors.Transparent;
        protected double graphicsActualLineScale = 1;
        protected TransformGroup transformGroup;
        internal Brush fillBrush; // a gradient fill; null fills with ObjectFillColor
        bool selected;

        protected GraphicsBase() { Id = ++lastId; }

        public int Id { get; set; }
        public bool IsSelected { get { return selected; } set { selected = value; RefreshDrawing(); } }
        public double LineWidth { get { return graphicsLineWidth; } set { graphicsLineWidth = value; RefreshDrawing(); } }
        public Color ObjectColor { get { return graphicsObjectColor; } set { graphicsObjectColor = value; RefreshDrawing(); } }
        public Color ObjectFillColor { get { return graphicsObjectFillColor; } set { graphicsObjectFillColor = value; fillBrush = null; RefreshDrawing(); } }
        public double ActualLineScale { get { return graphicsActualLineScale; } set { graphicsActualLineScale = value; } }
        public virtual double RotateAngle { get; set; }
        public double ScaleX { get; set; } = 1;
        public double ScaleY { get; set; } = 1;

        internal abstract Rect Bounds { get; }
        internal virtual int HandleCount => 0;
        internal virtual Point GetHandle(int n) => new Point();
        internal abstract void Start(Point p);   // a new graphic starts at p
        internal abstract void Extend(Point p);  // the drawing drag reached p
        public abstract void Move(double dx, double dy);
        public virtual void MoveHandleTo(Point point, int handleNumber) { }

        internal void Begin(Point p, double lineWidth, Color color, Color fill)
        {
            graphicsLineWidth = lineWidth;
            graphicsObjectColor = color;
            graphicsObjectFillColor = fill;
            Start(p);
            RefreshDrawing();
        }

        internal Brush Fill => fillBrush ?? new SolidColorBrush(graphicsObjectFillColor);
        internal Pen Outline => new Pen(new SolidColorBrush(graphicsObjectColor), graphicsLineWidth)
        { LineJoin = PenLineJoin.Round, StartLineCap = PenLineCap.Round, EndLineCap = PenLineCap.Round };
        internal virtual Geometry GetGeometry() => Geometry.Empty;
        internal virtual void Draw(DrawingContext dc) => dc.DrawGeometry(Fill, Outline, GetGeometry());

        public void RefreshDrawing()
        {
            using (DrawingContext dc = RenderOpen())
            {
                Draw(dc);
                if (selected)
                {
                    dc.DrawRectangle(null, new Pen(Brushes.Gray, 1) { DashStyle = DashStyles.Dash }, Bounds);
                    for (int i = 1; i <= HandleCount; i++)
                        dc.DrawRectangle(Brushes.White, new Pen(Brushes.Black, 1), HandleRect(i));
                }
            }
            Rect b = Bounds;
            double cx = b.X + b.Width / 2, cy = b.Y + b.Height / 2;
            transformGroup = new TransformGroup();
            transformGroup.Children.Add(new ScaleTransform(ScaleX, ScaleY, cx, cy));
            transformGroup.Children.Add(new RotateTransform(RotateAngle, cx, cy));
            Transform = transformGroup;
        }

        Rect HandleRect(int n)
        {
            Point p = GetHandle(n);
            return new Rect(p.X - 4, p.Y - 4, 8, 8);
        }

        // canvas point -> the graphic's own, untransformed coordinates
        internal Point ToLocal(Point p)
        {
            GeneralTransform inverse = Transform?.Inverse;
            return inverse == null ? p : inverse.Transform(p);
        }

        internal int HandleAt(Point p)
        {
            p = ToLocal(p);
            for (int i = 1; i <= HandleCount; i++)
                if (HandleRect(i).Contains(p)) return i;
            return 0;
        }

        internal virtual bool Contains(Point p)
        {
            Rect b = Bounds;
            b.Inflate(graphicsLineWidth / 2 + 3, graphicsLineWidth / 2 + 3);
            return b.Contains(ToLocal(p));
        }

        public virtual PropertiesGraphicsBase CreateSerializedObject()
        {
            var p = new PropertiesGraphicsShape { Kind = GetType().Name };
            SaveTo(p);
            return p;
        }

        internal virtual void SaveTo(PropertiesGraphicsBase p)
        {
            p.Id = Id;
            p.IsSelected = selected;
            p.LineWidth = graphicsLineWidth;
            p.ObjectColor = graphicsObjectColor;
            p.ObjectFillColor = graphicsObjectFillColor;
            p.Fill = fillBrush;
            p.RotateAngle = RotateAngle;
            p.ScaleX = ScaleX;
            p.ScaleY = ScaleY;
            p.Opacity = Opacity;
        }

        internal virtual void LoadFrom(PropertiesGraphicsBase p)
        {
            if (p.Id != 0) Id = p.Id;
            selected = p.IsSelected;
            graphicsLineWidth = p.LineWidth;
            graphicsObjectColor = p.ObjectColor;
            graphicsObjectFillColor = p.ObjectFillColor;
            fillBrush = p.Fill;
            RotateAngle = p.RotateAngle;
            ScaleX = p.ScaleX;
            ScaleY = p.ScaleY;
            Opacity = p.Opacity;
        }
    }

    // Graphics held by a rectangle, with handles 1..8 clockwise from the top-left corner.
    public abstract class GraphicsRectangleBase : GraphicsBase
    {
        protected double rectangleLeft, rectangleTop, rectangleRight, rectangleBottom;
        internal int sides = 5; // polygon and star only

        public double Left { get { return rectangleLeft; } set { rectangleLeft = value; } }
        public double Top { get { return rectangleTop; } set { rectangleTop = value; } }
        public double Right { get { return rectangleRight; } set { rectangleRight = value; } }
        public double Bottom { get { return rectangleBottom; } set { rectangleBottom = value; } }
        public Rect Rectangle => new Rect(new Point(rectangleLeft, rectangleTop), new Point(rectangleRight, rectangleBottom));
        public Point Position => new Point(rectangleLeft, rectangleTop);
        public int HandleNumber { get; set; } // the handle moved last
        public Point MoveTo { get; set; }     // where it was moved to

        internal override Rect Bounds => Rectangle;
        internal override int HandleCount => 8;

        internal override Point GetHandle(int n)
        {
            double x = n == 1 || n >= 7 ? rectangleLeft : n == 2 || n == 6 ? (rectangleLeft + rectangleRight) / 2 : rectangleRight;
            double y = n <= 3 ? rectangleTop : n == 4 || n == 8 ? (rectangleTop + rectangleBottom) / 2 : rectangleBottom;
            return new Point(x, y);
        }

        public override void MoveHandleTo(Point point, int handleNumber)
        {
            HandleNumber = handleNumber;
            MoveTo = point;
            if (handleNumber == 1 || handleNumber >= 7) rectangleLeft = point.X;
            if (handleNumber >= 3 && handleNumber <= 5) rectangleRight = point.X;
            if (handleNumber <= 3) rectangleTop = point.Y;
            if (handleNumber >= 5 && handleNumber <= 7) rectangleBottom = point.Y;
            RefreshDrawing();
        }

        public override void Move(double dx, double dy)
        {
            rectangleLeft += dx;
            rectangleRight += dx;
            rectangleTop += dy;
            rectangleBottom += dy;
            RefreshDrawing();
        }

        internal override void Start(Point p)
        {
            rectangleLeft = rectangleRight = p.X;
            rectangleTop = rectangleBottom = p.Y;
        }

        internal override void Extend(Point p) => MoveHandleTo(p, 5);

        internal override void SaveTo(PropertiesGraphicsBase p)
        {
            base.SaveTo(p);
            p.Left = rectangleLeft;
            p.Top = rectangleTop;
            p.Right = rectangleRight;
            p.Bottom = rectangleBottom;
            if (p is PropertiesGraphicsShape s) s.Sides = sides;
        }

        internal override void LoadFrom(PropertiesGraphicsBase p)
        {
            base.LoadFrom(p);
            rectangleLeft = p.Left;
            rectangleTop = p.Top;
            rectangleRight = p.Right;
            rectangleBottom = p.Bottom;
            if (p is PropertiesGraphicsShape s) sides = s.Sides;
        }

        // A regular polygon (inner = 1) or star (inner < 1) inside the rectangle, first corner on top.
        internal Geometry RegularShape(double inner)
        {
            Rect r = Rectangle;
            int n = inner < 1 ? sides * 2 : sides;
            var points = new Point[n];
            for (int i = 0; i < n; i++)
            {
                double a = -Math.PI / 2 + 2 * Math.PI * i / n, k = i % 2 == 1 ? inner : 1;
                points[i] = new Point(r.X + r.Width / 2 * (1 + k * Math.Cos(a)), r.Y + r.Height / 2 * (1 + k * Math.Sin(a)));
            }
            return new PathGeometry(new[] { new PathFigure(points[0], new[] { new PolyLineSegment(points.Skip(1), true) }, true) });
        }
    }

    public class GraphicsRectangle : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry() => new RectangleGeometry(Rectangle);
    }

    public class GraphicsEllipse : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry() => new EllipseGeometry(Rectangle);
    }

    public class GraphicsRoundedSquare : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry()
        {
            Rect r = Rectangle;
            double corner = Math.Min(r.Width, r.Height) / 5;
            return new RectangleGeometry(r, corner, corner);
        }
    }

    public class GraphicsPolygon : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry() => RegularShape(1);
    }

    public class GraphicsStar : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry() => RegularShape(0.45);
    }

    public class GraphicsNoSign : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry()
        {
            Rect r = Rectangle;
            double cx = r.X + r.Width / 2, cy = r.Y + r.Height / 2, dx = r.Width * 0.3536, dy = r.Height * 0.3536;
            var g = new GeometryGroup();
            g.Children.Add(new EllipseGeometry(r));
            g.Children.Add(new LineGeometry(new Point(cx - dx, cy - dy), new Point(cx + dx, cy + dy)));
            return g;
        }
    }

    public class GraphicsRegistrationTarget : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry()
        {
            Rect r = Rectangle, circle = Rectangle;
            circle.Inflate(-r.Width * 0.2, -r.Height * 0.2);
            double cx = r.X + r.Width / 2, cy = r.Y + r.Height / 2;
            var g = new GeometryGroup();
            g.Children.Add(new EllipseGeometry(circle));
            g.Children.Add(new LineGeometry(new Point(r.Left, cy), new Point(r.Right, cy)));
            g.Children.Add(new LineGeometry(new Point(cx, r.Top), new Point(cx, r.Bottom)));
            return g;
        }
    }

    public class GraphicsCheckMark : GraphicsRectangleBase
    {
        internal override Geometry GetGeometry()
        {
            Rect r = Rectangle;
            var tick = new[] { new Point(r.Left + r.Width * 0.38, r.Bottom), new Point(r.Right, r.Top) };
            var figure = new PathFigure(new Point(r.Left, r.Top + r.Height * 0.55), new[] { new PolyLineSegment(tick, true) }, false) { IsFilled = false };
            return new PathGeometry(new[] { figure });
        }
    }

    public class GraphicsText : GraphicsRectangleBase
    {
        internal string text = "";
        internal FontStretch textFontStretch = FontStretches.Normal;
        public string TextFontFamilyName { get; set; } = "Tahoma";
        public double TextFontSize { get; set; } = 12;
        public FontStyle TextFontStyle { get; set; } = FontStyles.Normal;
        public FontWeight TextFontWeight { get; set; } = FontWeights.Normal;
        public Color StrokeColor { get; set; } = Colors.Black;
        public double StrokeThickness { get; set; }

        internal FormattedText Format() => new FormattedText(text, CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
            new Typeface(new FontFamily(TextFontFamilyName), TextFontStyle, TextFontWeight, textFontStretch), TextFontSize, Brushes.Black, 1.0);

        // sizes the rectangle to the text
        internal void Fit()
        {
            FormattedText ft = Format();
            rectangleRight = rectangleLeft + ft.WidthIncludingTrailingWhitespace + 1;
            rectangleBottom = rectangleTop + ft.Height;
        }

        internal override void Draw(DrawingContext dc)
        {
            Rect r = Rectangle;
            dc.DrawRectangle(Fill, null, r);
            FormattedText ft = Format();
            if (r.Width > 0) ft.MaxTextWidth = r.Width;
            Pen stroke = StrokeThickness > 0 ? new Pen(new SolidColorBrush(StrokeColor), StrokeThickness) : null;
            dc.DrawGeometry(new SolidColorBrush(graphicsObjectColor), stroke, ft.BuildGeometry(r.TopLeft));
        }

        internal override void SaveTo(PropertiesGraphicsBase p)
        {
            base.SaveTo(p);
            var s = (PropertiesGraphicsShape)p;
            s.Text = text;
            s.TextFontFamilyName = TextFontFamilyName;
            s.TextFontSize = TextFontSize;
            s.TextFontStyle = TextFontStyle.ToString();
            s.TextFontWeight = TextFontWeight.ToString();
            s.TextFontStretch = textFontStretch.ToString();
            s.StrokeColor = StrokeColor;
            s.StrokeThickness = StrokeThickness;
        }

        internal override void LoadFrom(PropertiesGraphicsBase p)
        {
            base.LoadFrom(p);
            var s = (PropertiesGraphicsShape)p;
            text = s.Text;
            TextFontFamilyName = s.TextFontFamilyName;
            TextFontSize = s.TextFontSize;
            TextFontStyle = (FontStyle)new FontStyleConverter().ConvertFromInvariantString(s.TextFontStyle);
            TextFontWeight = (FontWeight)new FontWeightConverter().ConvertFromInvariantString(s.TextFontWeight);
            textFontStretch = (FontStretch)new FontStretchConverter().ConvertFromInvariantString(s.TextFontStretch);
            StrokeColor = s.StrokeColor;
            StrokeThickness = s.StrokeThickness;
        }
    }

    public class GraphicsImage : GraphicsRectangleBase
    {
        protected ImageSource graphicsObjectFillImage;

        public GraphicsImage()
        {
            rectangleRight = rectangleBottom = 100; // the add-on shapes draw into 100 x 100
        }

        public GraphicsImage(double left, double top, double right, double bottom, double lineWidth, Color objectColor, ImageSource objectFillImage, double actualScale)
        {
            rectangleLeft = left;
            rectangleTop = top;
            rectangleRight = right;
            rectangleBottom = bottom;
            graphicsLineWidth = lineWidth;
            graphicsObjectColor = objectColor;
            graphicsObjectFillImage = objectFillImage;
            graphicsActualLineScale = actualScale;
            RefreshDrawing();
        }

        public ImageSource ObjectFillImage { get { return graphicsObjectFillImage; } set { graphicsObjectFillImage = value; RefreshDrawing(); } }

        // An image keeps its turn in OriginalAngle, the angle its files store.
        public double OriginalAngle { get; set; }
        public override double RotateAngle { get { return OriginalAngle; } set { OriginalAngle = value; } }

        public Rect RectangleTransformed => transformGroup == null ? Rectangle : transformGroup.TransformBounds(Rectangle);

        // The image as it shows: turned and flipped, filling RectangleTransformed.
        public ImageBrush ImageBrushTransformed
        {
            get
            {
                if (graphicsObjectFillImage == null || transformGroup == null || transformGroup.Value.IsIdentity)
                    return new ImageBrush(graphicsObjectFillImage);
                Rect b = RectangleTransformed;
                var visual = new DrawingVisual();
                using (DrawingContext dc = visual.RenderOpen())
                {
                    dc.PushTransform(new TranslateTransform(-b.X, -b.Y));
                    dc.PushTransform(transformGroup);
                    dc.DrawImage(graphicsObjectFillImage, Rectangle);
                }
                var bitmap = new RenderTargetBitmap((int)Math.Ceiling(b.Width), (int)Math.Ceiling(b.Height), 96, 96, PixelFormats.Pbgra32);
                bitmap.Render(visual);
                return new ImageBrush(bitmap);
            }
        }

        internal override bool Contains(Point p) => Rectangle.Contains(ToLocal(p)); // no outline is drawn

        internal override void Draw(DrawingContext dc)
        {
            dc.DrawRectangle(Fill, null, Rectangle);
            if (graphicsObjectFillImage != null) dc.DrawImage(graphicsObjectFillImage, Rectangle);
        }

        public override PropertiesGraphicsBase CreateSerializedObject()
        {
            var p = new PropertiesGraphicsImage();
            SaveTo(p);
            return p;
        }

        internal override void SaveTo(PropertiesGraphicsBase p)
        {
            base.SaveTo(p);
            ((PropertiesGraphicsImage)p).ObjectFillImage = graphicsObjectFillImage;
        }

        internal override void LoadFrom(PropertiesGraphicsBase p)
        {
            base.LoadFrom(p);
            graphicsObjectFillImage = ((PropertiesGraphicsImage)p).ObjectFillImage;
        }
    }

    // Graphics held by a list of points: lines (two points, two handles) and free-hand strokes.
    public abstract class GraphicsPointsBase : GraphicsBase
    {
        internal List<Point> points = new List<Point>();
        internal PolyLineTipType tip;

        internal override Rect Bounds
        {
            get
            {
                var r = new Rect(points[0], points[0]);
                foreach (Point p in points) r.Union(p);
                return r;
            }
        }

        internal override void Start(Point p)
        {
            points.Add(p);
            if (HandleCount == 2) points.Add(p);
        }

        internal override void Extend(Point p)
        {
            if (HandleCount == 2) { MoveHandleTo(p, 2); return; }
            points.Add(p);
            RefreshDrawing();
        }

        public override void Move(double dx, double dy)
        {
            for (int i = 0; i < points.Count; i++) points[i] = new Point(points[i].X + dx, points[i].Y + dy);
            RefreshDrawing();
        }

        internal override bool Contains(Point p)
        {
            p = ToLocal(p);
            for (int i = 0; i < points.Count; i++)
            {
                Point a = points[i], b = points[Math.Min(i + 1, points.Count - 1)];
                Vector ab = b - a;
                double t = ab.LengthSquared == 0 ? 0 : Math.Max(0, Math.Min(1, Vector.Multiply(p - a, ab) / ab.LengthSquared));
                if ((p - (a + t * ab)).Length <= graphicsLineWidth / 2 + 3) return true;
            }
            return false;
        }

        internal override Geometry GetGeometry() =>
            new PathGeometry(new[] { new PathFigure(points[0], new[] { new PolyLineSegment(points.Skip(1), true) }, false) { IsFilled = false } });

        internal override void SaveTo(PropertiesGraphicsBase p)
        {
            base.SaveTo(p);
            var s = (PropertiesGraphicsShape)p;
            s.Points = new List<Point>(points);
            s.Tip = tip;
        }

        internal override void LoadFrom(PropertiesGraphicsBase p)
        {
            base.LoadFrom(p);
            var s = (PropertiesGraphicsShape)p;
            points = new List<Point>(s.Points);
            tip = s.Tip;
        }
    }

    public class GraphicsLine : GraphicsPointsBase
    {
        internal override int HandleCount => 2;
        internal override Point GetHandle(int n) => points[n - 1];

        public override void MoveHandleTo(Point point, int handleNumber)
        {
            points[handleNumber - 1] = point;
            RefreshDrawing();
        }
    }

    public class GraphicsArrow : GraphicsLine
    {
        internal override Geometry GetGeometry()
        {
            Point end = points[1];
            Vector back = points[0] - end;
            if (back.Length == 0) return base.GetGeometry();
            back.Normalize();
            back *= Math.Max(10, graphicsLineWidth * 3);
            var turn = new Matrix();
            turn.Rotate(25);
            Vector left = turn.Transform(back);
            turn.Rotate(-50);
            var g = new GeometryGroup();
            g.Children.Add(base.GetGeometry());
            g.Children.Add(new LineGeometry(end, end + left));
            g.Children.Add(new LineGeometry(end, end + turn.Transform(back)));
            return g;
        }
    }

    // The pen: a round tip, or a flat nib that sweeps its shape along the stroke.
    public class GraphicsPolyLine : GraphicsPointsBase
    {
        internal override void Draw(DrawingContext dc)
        {
            if (tip == PolyLineTipType.Point) { base.Draw(dc); return; }
            Vector nib = tip == PolyLineTipType.BevelLeft ? new Vector(0.7071, -0.7071)
                : tip == PolyLineTipType.BevelRight ? new Vector(0.7071, 0.7071)
                : tip == PolyLineTipType.Horizontal ? new Vector(1, 0) : new Vector(0, 1);
            nib *= graphicsLineWidth / 2;
            var g = new StreamGeometry { FillRule = FillRule.Nonzero };
            using (StreamGeometryContext c = g.Open())
                for (int i = 0; i < points.Count; i++)
                {
                    Point a = points[i], b = points[Math.Min(i + 1, points.Count - 1)];
                    c.BeginFigure(a - nib, true, true);
                    c.PolyLineTo(new[] { a + nib, b + nib, b - nib }, true, false);
                }
            var brush = new SolidColorBrush(graphicsObjectColor);
            dc.DrawGeometry(brush, new Pen(brush, 1), g);
        }
    }

    // The brush: a wide, see-through stroke whose colour is set by the brush effect.
    public class GraphicsBrush : GraphicsPointsBase
    {
    }
}
