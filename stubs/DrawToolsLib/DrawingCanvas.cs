// Stand-in for the outside library DrawToolsLib (not available), written from its callers.
// DrawingCanvas: a Canvas that hosts the graphics as visuals. With the pointer tools a click
// selects, a drag moves the selection or resizes a graphic by a handle; the drawing tools draw a
// graphic by dragging, the fill tools fill the clicked graphic (or the background), the text tool
// places editable text and the image tool an image from a file. The canvas keeps its own undo
// history, a copy/paste clipboard, XML files of its graphics and background, and a context menu.
// HelperFunctions holds the shared selection commands and the CommandExecuted event.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Xml.Serialization;

namespace DrawToolsLib
{
    // None, Move and Thumb select and move; Pentagon draws a five-sided polygon, Squiggle a
    // rounded square and Scribble the brush.
    public enum ToolType
    {
        None, Move, Pen, Text, Line, Fill, Ellipse, Rect, Arrow, Thumb, Circle, Square, Image, Gradient,
        Polygon, Pentagon, Squiggle, CheckMark, Scribble, NoSign, RegistrationTarget, StarBurst
    }

    public enum BrushEffectType { Brighten, Darken, AddRed, AddGreen, AddBlue }

    public enum PolyLineTipType { Point, BevelLeft, BevelRight, Horizontal, Vertical }

    public enum ContextMenuCommand { cmdCopy, cmdCut, cmdPaste, RemoveSelection }

    public static class HelperFunctions
    {
        public class CommandExecutedEventArgs : EventArgs { }

        // raised after each command a user makes on a canvas (the sender)
        public static event EventHandler<CommandExecutedEventArgs> CommandExecuted;

        internal static void RaiseCommandExecuted(DrawingCanvas canvas) => CommandExecuted?.Invoke(canvas, new CommandExecutedEventArgs());

        // topmost first
        public static List<GraphicsBase> GetSelectedGraphicCollection(DrawingCanvas canvas) => canvas.Selection();

        public static void UnselectAll(DrawingCanvas canvas) => canvas.UnselectAll();

        // kept in the canvas history, without CommandExecuted: the caller's own action holds it
        public static void DeleteSelection(DrawingCanvas canvas) => canvas.DeleteSelection(false);

        public static void DeleteSelectionIndex(DrawingCanvas canvas) => canvas.DeleteSelection(true);

        public static void MoveSelectionToFront(DrawingCanvas canvas) => canvas.MoveSelection(true);

        public static void MoveSelectionToBack(DrawingCanvas canvas) => canvas.MoveSelection(false);

        // lets the fill tools fill the canvas background where they hit no graphic
        public static void ApplyFillTool(DrawingCanvas canvas, bool value) => canvas.fillBackground = value;

        public static bool SelectAtIndex(DrawingCanvas canvas, int index)
        {
            List<GraphicsBase> all = canvas.GetGraphicsList();
            if (index < 0 || index >= all.Count) return false;
            all[index].IsSelected = true;
            return true;
        }
    }

    public class DrawingCanvas : Canvas
    {
        public class ContextMenuClickedEventArgs : RoutedEventArgs
        {
            public ContextMenuClickedEventArgs(RoutedEvent routedEvent, ContextMenuCommand command) : base(routedEvent) { MenuCommand = command; }
            public ContextMenuCommand MenuCommand { get; }
        }

        public delegate void ContextMenuClickedEventHandler(object sender, ContextMenuClickedEventArgs e);

        public static readonly RoutedEvent ContextMenuClickedEvent = EventManager.RegisterRoutedEvent(
            "ContextMenuClicked", RoutingStrategy.Bubble, typeof(ContextMenuClickedEventHandler), typeof(DrawingCanvas));

        public event ContextMenuClickedEventHandler ContextMenuClicked
        {
            add { AddHandler(ContextMenuClickedEvent, value); }
            remove { RemoveHandler(ContextMenuClickedEvent, value); }
        }

        // One undo step: graphics added (Before null), deleted (After null) or changed.
        sealed class Change
        {
            public readonly GraphicsBase Graphic;
            public readonly int Index;
            public readonly PropertiesGraphicsBase Before, After;

            public Change(GraphicsBase graphic, int index, PropertiesGraphicsBase before, PropertiesGraphicsBase after)
            {
                Graphic = graphic;
                Index = index;
                Before = before;
                After = after;
            }
        }

        enum Drag { None, Move, Resize, Draw }

        static readonly Color[] effectColors = { Colors.White, Colors.Black, Colors.Red, Colors.Lime, Colors.Blue };
        static List<PropertiesGraphicsBase> clipboard = new List<PropertiesGraphicsBase>();

        readonly VisualCollection graphics;
        readonly ContextMenu menu = new ContextMenu();
        readonly List<List<Change>> undo = new List<List<Change>>(), redo = new List<List<Change>>();
        internal bool fillBackground;
        Drag drag;
        Point start, last;
        GraphicsBase active;
        int handle;
        List<GraphicsBase> dragged;
        List<PropertiesGraphicsBase> before;
        TextBox editor;
        GraphicsText edited;
        int editedIndex;

        double lineWidth = 1, textFontSize = 12, textStrokeThicknes;
        Color objectColor = Colors.Black, objectFillColor = Colors.Transparent, textStrokeColor = Colors.Black;
        string textFontFamilyName = "Tahoma";
        FontStyle textFontStyle = FontStyles.Normal;
        FontWeight textFontWeight = FontWeights.Normal;
        FontStretch textFontStretch = FontStretches.Normal;
        bool disableSelectItems;

        public DrawingCanvas()
        {
            graphics = new VisualCollection(this);
            Background = new SolidColorBrush(Colors.Transparent);
            string[] headers = { "Copy", "Cut", "Paste", "Remove" };
            for (int i = 0; i < headers.Length; i++)
            {
                var item = new MenuItem { Header = headers[i], Tag = (ContextMenuCommand)i };
                item.Click += MenuItem_Click;
                menu.Items.Add(item);
            }
            ContextMenu = menu;
        }

        /// <summary>
        /// Tool here, and LineWidth, ObjectColor and the text settings below, are plain properties
        /// in this stub, so they cannot be the target of a binding, unlike DrawToolsLib, where they
        /// are dependency properties.
        /// </summary>
        public ToolType Tool { get; set; }
        public int Sides { get; set; } = 5;
        public BrushEffectType BrushEffect { get; set; }
        public PolyLineTipType PolyLineTip { get; set; }
        public Brush GradientBrush { get; set; }
        public Color GradientFillStartColor { get; set; } = Colors.White;
        public Color GradientFillEndColor { get; set; } = Colors.Black;
        public bool IsShiftKeyDown { get; set; } // keeps the proportions of a corner resize
        public PropertiesDrawCanvas PropertiesDrawCanvas { get; set; }

        // clicks leave the selection alone (it is set from outside) and there is no context menu
        public bool DisableSelectItems
        {
            get { return disableSelectItems; }
            set { disableSelectItems = value; ContextMenu = value ? null : menu; }
        }

        // A change of these also applies to the selected graphics, as one undo step.
        public double LineWidth { get { return lineWidth; } set { Set(ref lineWidth, value, (GraphicsBase g) => g.LineWidth, (g, v) => g.LineWidth = v); } }
        public Color ObjectColor { get { return objectColor; } set { Set(ref objectColor, value, (GraphicsBase g) => g.ObjectColor, (g, v) => g.ObjectColor = v); } }
        public Color ObjectFillColor { get { return objectFillColor; } set { Set(ref objectFillColor, value, (GraphicsBase g) => g.ObjectFillColor, (g, v) => g.ObjectFillColor = v); } }
        public string TextFontFamilyName { get { return textFontFamilyName; } set { Set(ref textFontFamilyName, value, (GraphicsText g) => g.TextFontFamilyName, (g, v) => g.TextFontFamilyName = v); } }
        public double TextFontSize { get { return textFontSize; } set { Set(ref textFontSize, value, (GraphicsText g) => g.TextFontSize, (g, v) => g.TextFontSize = v); } }
        public FontStyle TextFontStyle { get { return textFontStyle; } set { Set(ref textFontStyle, value, (GraphicsText g) => g.TextFontStyle, (g, v) => g.TextFontStyle = v); } }
        public FontWeight TextFontWeight { get { return textFontWeight; } set { Set(ref textFontWeight, value, (GraphicsText g) => g.TextFontWeight, (g, v) => g.TextFontWeight = v); } }
        public FontStretch TextFontStretch { get { return textFontStretch; } set { Set(ref textFontStretch, value, (GraphicsText g) => g.textFontStretch, (g, v) => g.textFontStretch = v); } }
        public Color TextStrokeColor { get { return textStrokeColor; } set { Set(ref textStrokeColor, value, (GraphicsText g) => g.StrokeColor, (g, v) => g.StrokeColor = v); } }
        public double TextStrokeThicknes { get { return textStrokeThicknes; } set { Set(ref textStrokeThicknes, value, (GraphicsText g) => g.StrokeThickness, (g, v) => g.StrokeThickness = v); } }

        void Set<T, TGraphic>(ref T field, T value, Func<TGraphic, T> get, Action<TGraphic, T> set) where TGraphic : GraphicsBase
        {
            if (Equals(field, value)) return;
            field = value;
            var step = new List<Change>();
            foreach (TGraphic g in Selection().OfType<TGraphic>())
            {
                if (Equals(get(g), value)) continue;
                PropertiesGraphicsBase was = g.CreateSerializedObject();
                set(g, value);
                g.RefreshDrawing();
                step.Add(new Change(g, 0, was, g.CreateSerializedObject()));
            }
            if (step.Count > 0) Record(step, true);
        }

        protected override int VisualChildrenCount => graphics.Count + base.VisualChildrenCount;

        protected override Visual GetVisualChild(int index) => index < graphics.Count ? graphics[index] : base.GetVisualChild(index - graphics.Count);

        public List<GraphicsBase> GetGraphicsList() => graphics.Cast<GraphicsBase>().ToList();

        internal List<GraphicsBase> Selection()
        {
            List<GraphicsBase> selected = GetGraphicsList().Where(g => g.IsSelected).ToList();
            selected.Reverse();
            return selected;
        }

        public void Add(GraphicsBase graphic)
        {
            graphics.Add(graphic);
            graphic.RefreshDrawing();
        }

        public void Insert(int index, GraphicsBase graphic)
        {
            graphics.Insert(index, graphic);
            graphic.RefreshDrawing();
        }

        public void RemoveAt(int index) => graphics.RemoveAt(index);

        public void DeleteAtIndex(int index) => graphics.RemoveAt(index);

        public void Delete() => DeleteSelection(true);

        public void DeleteAll()
        {
            SelectAll();
            DeleteSelection(false);
        }

        public void Clear()
        {
            graphics.Clear();
            undo.Clear();
            redo.Clear();
        }

        public void SelectAll() => Select(true);

        public void UnselectAll() => Select(false);

        void Select(bool selected)
        {
            foreach (GraphicsBase g in GetGraphicsList())
                if (g.IsSelected != selected) g.IsSelected = selected;
        }

        internal void DeleteSelection(bool raise)
        {
            var step = new List<Change>();
            for (int i = 0; i < graphics.Count; i++)
            {
                var g = (GraphicsBase)graphics[i];
                if (g.IsSelected) step.Add(new Change(g, i, g.CreateSerializedObject(), null));
            }
            if (step.Count == 0) return;
            foreach (Change c in step) graphics.Remove(c.Graphic);
            Record(step, raise);
        }

        internal void MoveSelection(bool toFront)
        {
            List<GraphicsBase> selected = GetGraphicsList().Where(g => g.IsSelected).ToList();
            foreach (GraphicsBase g in selected) graphics.Remove(g);
            for (int i = 0; i < selected.Count; i++)
                if (toFront) graphics.Add(selected[i]); else graphics.Insert(i, selected[i]);
        }

        public void Copy() => clipboard = GetGraphicsList().Where(g => g.IsSelected).Select(g => g.CreateSerializedObject()).ToList();

        public void Paste()
        {
            if (clipboard.Count == 0) return;
            UnselectAll();
            var step = new List<Change>();
            foreach (PropertiesGraphicsBase p in clipboard)
            {
                GraphicsBase g = p.CreateGraphics(this);
                g.Move(10, 10);
                g.IsSelected = true;
                step.Add(new Change(g, graphics.Count, null, g.CreateSerializedObject()));
                Add(g);
            }
            Record(step, true);
        }

        void Record(List<Change> step, bool raise)
        {
            undo.Add(step);
            redo.Clear();
            if (raise) HelperFunctions.RaiseCommandExecuted(this);
        }

        void RecordOne(GraphicsBase g, int index, PropertiesGraphicsBase was, PropertiesGraphicsBase now) =>
            Record(new List<Change> { new Change(g, index, was, now) }, true);

        public void Undo() => Step(undo, redo, true);

        public void Redo() => Step(redo, undo, false);

        void Step(List<List<Change>> from, List<List<Change>> to, bool back)
        {
            if (from.Count == 0) return;
            List<Change> step = from[from.Count - 1];
            from.RemoveAt(from.Count - 1);
            foreach (Change c in step)
            {
                PropertiesGraphicsBase was = back ? c.After : c.Before, now = back ? c.Before : c.After;
                if (now == null) graphics.Remove(c.Graphic);
                else if (was != null)
                {
                    c.Graphic.LoadFrom(now);
                    c.Graphic.RefreshDrawing();
                }
            }
            foreach (Change c in step.OrderBy(x => x.Index))
                if ((back ? c.After : c.Before) == null) graphics.Insert(Math.Min(c.Index, graphics.Count), c.Graphic);
            to.Add(step);
        }

        public void Save(string fileName)
        {
            using (FileStream stream = File.Create(fileName))
                new XmlSerializer(typeof(List<PropertiesGraphicsBase>)).Serialize(stream, GetGraphicsList().Select(g => g.CreateSerializedObject()).ToList());
        }

        public void Load(string fileName)
        {
            List<PropertiesGraphicsBase> list;
            using (FileStream stream = File.OpenRead(fileName))
                list = (List<PropertiesGraphicsBase>)new XmlSerializer(typeof(List<PropertiesGraphicsBase>)).Deserialize(stream);
            Clear();
            foreach (PropertiesGraphicsBase p in list) Add(p.CreateGraphics(this));
        }

        // An image background is saved apart by the caller; its colour here is the last fill.
        public void SaveDrawCanwasBackground(string fileName)
        {
            var p = new PropertiesDrawCanvas();
            if (Background is SolidColorBrush solid) p.ObjectFillColor = solid.Color;
            else if (Background is GradientBrush)
            {
                p.GradientFillEnable = true;
                p.GradientBrush = XamlWriter.Save(Background);
            }
            else p.ObjectFillColor = PropertiesDrawCanvas?.ObjectFillColor ?? Colors.Transparent;
            using (FileStream stream = File.Create(fileName))
                new XmlSerializer(typeof(PropertiesDrawCanvas)).Serialize(stream, p);
        }

        public void LoadBackground(string fileName)
        {
            using (FileStream stream = File.OpenRead(fileName))
                PropertiesDrawCanvas = (PropertiesDrawCanvas)new XmlSerializer(typeof(PropertiesDrawCanvas)).Deserialize(stream);
            Background = PropertiesDrawCanvas.GradientFillEnable
                ? (Brush)XamlReader.Parse(PropertiesDrawCanvas.GradientBrush)
                : new SolidColorBrush(PropertiesDrawCanvas.ObjectFillColor);
        }

        public void RefreshClip() => Clip = new RectangleGeometry(new Rect(0, 0, ActualWidth, ActualHeight));

        void MenuItem_Click(object sender, RoutedEventArgs e)
        {
            var command = (ContextMenuCommand)((MenuItem)sender).Tag;
            if (command == ContextMenuCommand.RemoveSelection) Delete();
            RaiseEvent(new ContextMenuClickedEventArgs(ContextMenuClickedEvent, command));
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            if (editor != null)
            {
                CommitText();
                return;
            }
            Point p = e.GetPosition(this);
            start = last = p;
            GraphicsBase hit = GetGraphicsList().LastOrDefault(g => g.Contains(p));
            switch (Tool)
            {
                case ToolType.Fill:
                case ToolType.Gradient:
                    FillAt(hit);
                    return;
                case ToolType.Text:
                    EditText(p, hit as GraphicsText);
                    return;
                case ToolType.Image:
                    PlaceImage(p);
                    return;
            }
            active = NewGraphic();
            if (active != null)
            {
                UnselectAll();
                Color color = active is GraphicsBrush ? effectColors[(int)BrushEffect] : objectColor;
                if (active is GraphicsBrush) color.A = 0x60;
                active.Begin(p, lineWidth, color, objectFillColor);
                graphics.Add(active);
                drag = Drag.Draw;
            }
            else
            {
                active = Selection().FirstOrDefault(g => g.HandleAt(p) > 0);
                if (active != null)
                {
                    handle = active.HandleAt(p);
                    dragged = new List<GraphicsBase> { active };
                    drag = Drag.Resize;
                }
                else
                {
                    if (!DisableSelectItems && (hit == null || !hit.IsSelected))
                    {
                        if ((Keyboard.Modifiers & ModifierKeys.Control) == 0) UnselectAll();
                        if (hit != null) hit.IsSelected = true;
                    }
                    dragged = Selection();
                    drag = hit != null && hit.IsSelected ? Drag.Move : Drag.None;
                }
                before = dragged.Select(g => g.CreateSerializedObject()).ToList();
            }
            if (drag != Drag.None) CaptureMouse();
        }

        GraphicsBase NewGraphic()
        {
            switch (Tool)
            {
                case ToolType.Pen: return new GraphicsPolyLine { tip = PolyLineTip };
                case ToolType.Scribble: return new GraphicsBrush();
                case ToolType.Line: return new GraphicsLine();
                case ToolType.Arrow: return new GraphicsArrow();
                case ToolType.Rect:
                case ToolType.Square: return new GraphicsRectangle();
                case ToolType.Ellipse:
                case ToolType.Circle: return new GraphicsEllipse();
                case ToolType.Squiggle: return new GraphicsRoundedSquare();
                case ToolType.Polygon: return new GraphicsPolygon { sides = Sides };
                case ToolType.Pentagon: return new GraphicsPolygon { sides = 5 };
                case ToolType.StarBurst: return new GraphicsStar { sides = Sides };
                case ToolType.CheckMark: return new GraphicsCheckMark();
                case ToolType.NoSign: return new GraphicsNoSign();
                case ToolType.RegistrationTarget: return new GraphicsRegistrationTarget();
                default: return null;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (drag == Drag.None) return;
            Point p = e.GetPosition(this);
            if (drag == Drag.Move)
                foreach (GraphicsBase g in dragged) g.Move(p.X - last.X, p.Y - last.Y);
            else if (drag == Drag.Resize)
                active.MoveHandleTo(KeepProportions(active.ToLocal(p)), handle);
            else if (Tool == ToolType.Square || Tool == ToolType.Circle)
            {
                double side = Math.Max(Math.Abs(p.X - start.X), Math.Abs(p.Y - start.Y));
                active.Extend(new Point(start.X + (p.X < start.X ? -side : side), start.Y + (p.Y < start.Y ? -side : side)));
            }
            else active.Extend(p);
            last = p;
        }

        Point KeepProportions(Point p)
        {
            var r = active as GraphicsRectangleBase;
            if (!IsShiftKeyDown || r == null || handle % 2 == 0 || r.Rectangle.Width == 0) return p;
            Point anchor = r.GetHandle((handle + 3) % 8 + 1);
            double height = Math.Abs(p.X - anchor.X) * r.Rectangle.Height / r.Rectangle.Width;
            return new Point(p.X, anchor.Y + (p.Y < anchor.Y ? -height : height));
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            if (drag == Drag.None) return;
            Drag done = drag;
            drag = Drag.None;
            ReleaseMouseCapture();
            if (done == Drag.Draw)
            {
                Rect b = active.Bounds;
                if (b.Width + b.Height < 3) graphics.Remove(active); // a bare click draws nothing
                else RecordOne(active, graphics.IndexOf(active), null, active.CreateSerializedObject());
            }
            else if (last != start)
            {
                var step = new List<Change>();
                for (int i = 0; i < dragged.Count; i++) step.Add(new Change(dragged[i], 0, before[i], dragged[i].CreateSerializedObject()));
                Record(step, true);
            }
        }

        void FillAt(GraphicsBase hit)
        {
            Brush gradient = Tool != ToolType.Gradient ? null
                : GradientBrush?.Clone() ?? new LinearGradientBrush(GradientFillStartColor, GradientFillEndColor, 0);
            if (hit != null)
            {
                PropertiesGraphicsBase was = hit.CreateSerializedObject();
                hit.ObjectFillColor = objectFillColor;
                hit.fillBrush = gradient;
                hit.RefreshDrawing();
                RecordOne(hit, 0, was, hit.CreateSerializedObject());
            }
            else if (fillBackground)
            {
                Background = gradient ?? new SolidColorBrush(objectFillColor);
                PropertiesDrawCanvas = new PropertiesDrawCanvas
                {
                    GradientFillEnable = gradient != null,
                    ObjectFillColor = objectFillColor,
                    GradientBrush = gradient == null ? null : XamlWriter.Save(gradient)
                };
            }
        }

        // Opens a text box on a text graphic, or on a new one at p; CommitText ends it.
        void EditText(Point p, GraphicsText hit)
        {
            UnselectAll();
            edited = hit;
            editedIndex = hit == null ? -1 : graphics.IndexOf(hit);
            if (hit == null)
            {
                edited = new GraphicsText
                {
                    TextFontFamilyName = textFontFamilyName,
                    TextFontSize = textFontSize,
                    TextFontStyle = textFontStyle,
                    TextFontWeight = textFontWeight,
                    textFontStretch = textFontStretch,
                    StrokeColor = textStrokeColor,
                    StrokeThickness = textStrokeThicknes
                };
                edited.Begin(p, 0, objectColor, objectFillColor);
            }
            else graphics.Remove(hit);
            editor = new TextBox
            {
                Text = edited.text,
                AcceptsReturn = true,
                MinWidth = 40,
                FontFamily = new FontFamily(edited.TextFontFamilyName),
                FontSize = edited.TextFontSize,
                FontStyle = edited.TextFontStyle,
                FontWeight = edited.TextFontWeight,
                FontStretch = edited.textFontStretch,
                Foreground = new SolidColorBrush(edited.ObjectColor)
            };
            SetLeft(editor, edited.Rectangle.Left);
            SetTop(editor, edited.Rectangle.Top);
            editor.LostKeyboardFocus += (s, e) => CommitText();
            editor.Loaded += (s, e) => ((TextBox)s).Focus();
            Children.Add(editor);
        }

        void CommitText()
        {
            TextBox box = editor;
            if (box == null) return;
            editor = null;
            Children.Remove(box);
            PropertiesGraphicsBase was = editedIndex < 0 ? null : edited.CreateSerializedObject();
            int index = editedIndex < 0 ? graphics.Count : editedIndex;
            if (box.Text.Length == 0)
            {
                if (was != null) RecordOne(edited, index, was, null);
                return;
            }
            edited.text = box.Text;
            edited.Fit();
            Insert(index, edited);
            RecordOne(edited, index, was, edited.CreateSerializedObject());
        }

        void PlaceImage(Point p)
        {
            var dialog = new Microsoft.Win32.OpenFileDialog { Filter = "Images|*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.tif;*.tiff" };
            if (dialog.ShowDialog() != true) return;
            var image = new BitmapImage(new Uri(dialog.FileName));
            var g = new GraphicsImage(p.X, p.Y, p.X + image.Width, p.Y + image.Height, 0, Colors.Transparent, image, 1);
            Add(g);
            RecordOne(g, graphics.Count - 1, null, g.CreateSerializedObject());
        }
    }
}
