/*
 * Implements a drop-down color picker control. A button opens a popup that holds fixed swatch
 * panels, a recent-colors strip, and an editor linking a hue strip, a saturation/value square, RGB
 * numeric boxes, CMYK text boxes and a hex readout. Each input path (mouse drag, RGB entry, CMYK
 * entry, swatch click) converts through one ColorSpace instance into m_selectedColor and then
 * rewrites the other views. The changedMode flag and the two drag flags stop those rewrites from
 * re-triggering the handlers that caused them. Committing writes the SelectedColor dependency
 * property, whose callback either reloads the editor or raises SelectColorChanged, depending on
 * isSetColor.
 */
using ColorPicker.Common;
using ColorPicker.View;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace ColorPicker.View
{
    /// <summary>
    /// Interaction logic for ColorPickerView.xaml
    /// </summary>
    public partial class ColorPickerView : UserControl
    {
        #region Public member

        /// <summary>
        /// Defaults to white. The change callback fires only when the stored value actually
        /// differs, so assigning the current color again updates nothing and raises no event.
        /// </summary>
        public static DependencyProperty SelectedColorProperty
            = DependencyProperty.Register(
            "SelectedColor", typeof(Color), typeof(ColorPickerView),
            new PropertyMetadata(Colors.White, SelectedColorChanged));
        /// <summary>
        /// Raised with the committed color, both from the swatch handler and from SetColor when
        /// isSetColor is false.
        /// </summary>
        public event ColorSelectedHandler SelectColorChanged;
        public Color SelectedColor
        {
            get { return (Color)GetValue(SelectedColorProperty); }
            set { SetValue(SelectedColorProperty, value); }
        }
        #endregion

        #region Public method
        /// <summary>
        /// Pushes the new value into the preview rectangle and the button's color, then calls
        /// SetColor, which either reloads every editor field or only raises SelectColorChanged. The
        /// null checks let it run even when those named parts are not there.
        /// </summary>
        private static void SelectedColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is ColorPickerView)
            {
                ColorPickerView picker = (d as ColorPickerView);

                if (null != picker)
                {
                    if (null != picker.SelectedColorRect)
                        picker.SelectedColorRect.Fill = new SolidColorBrush(picker.SelectedColor);
                    if (null != picker.btColorPicker)
                        picker.btColorPicker.Color = picker.SelectedColor;
                    picker.SetColor();
                }
            }
        }
        #endregion

        #region Private member
        /// <summary>
        /// Re-entrancy guard, set while one handler writes the other fields. While it is set, the
        /// value-changed and text-changed handlers and UpdateSample return early instead of
        /// converting the color again.
        /// </summary>
        private bool changedMode = false;
        private ColorSpace m_colorSpace;
        /// <summary>
        /// True only between a left press and a release or leave on the hue strip. The RGB and CMYK
        /// handlers ignore changes while either drag flag is set, since dragging itself rewrites
        /// those fields.
        /// </summary>
        private bool m_sliderMouseDown;
        private bool m_sampleMouseDown;
        /// <summary>
        /// Set by focus on a CMYK box. TextBox_TextChanged only converts when it is true, so text
        /// that code writes into those boxes is not treated as typing.
        /// </summary>
        private bool isCmykTextFocused = false;
        /// <summary>
        /// When false, SetColor skips reloading the editor and just raises SelectColorChanged.
        /// btOk_Click clears it around its own assignment of SelectedColor.
        /// </summary>
        private bool isSetColor = true;
        private bool isClose = true;

        #region for hue Slider

        /// <summary>
        /// Hue in degrees, 0 to 360, derived from the vertical position on the hue strip.
        /// </summary>
        private float m_selectedHue;

        #endregion

        #region For sample selection

        /// <summary>
        /// Last picked point in the sample square, kept so a hue change can recompute the color at
        /// the same saturation and value.
        /// </summary>
        private int m_sampleX;
        private int m_sampleY;
        /// <summary>
        /// Working color of the editor; it reaches SelectedColor only when a commit copies it
        /// there.
        /// </summary>
        private Color m_selectedColor;
        private LinearGradientBrush advancedRectangleGradient = new LinearGradientBrush();

        #endregion

        #region CMYK

        /// <summary>
        /// Backing values for the C, M, Y and K properties, each shown in the text boxes with three
        /// decimals.
        /// </summary>
        private double c = 0;
        private double m = 0;
        private double y = 0;
        private double k = 0;

        #endregion

        /// <summary>
        /// Every swatch view created by CreateColorView, across all panels. Selection is
        /// cleared through this list, so a recent swatch must be removed from it when it leaves the
        /// recent panel.
        /// </summary>
        private List<ColorView> _colors = new List<ColorView>();

        #endregion

        #region public function
        /// <summary>
        /// 사각형의 LinearGradientBrush 설정
        /// </summary>
        public LinearGradientBrush AdvancedRectangleGradient
        {
            get { return advancedRectangleGradient; }
            set { advancedRectangleGradient = value; }
        }
        /// <summary>
        /// Red 값
        /// </summary>
        public int R
        {
            // No backing field: reads and writes the numeric control directly, so a set can fire
            // that control's own change notifications.
            get { return numR.Value; }
            set { numR.Value = value; }
        }
        /// <summary>
        /// Green 값
        /// </summary>
        public int G
        {
            get { return numG.Value; }
            set { numG.Value = value; }
        }
        /// <summary>
        /// Blue 값
        /// </summary>
        public int B
        {
            get { return numB.Value; }
            set { numB.Value = value; }
        }
        /// <summary>
        /// C 값(CMYK Color mode)
        /// </summary>
        public double C
        {
            get { return c; }
            // Stores the value and writes it to the text box in fixed three-decimal form, for
            // example 0.25 becomes 0.250.
            set { this.c = value; txtC.Text = this.c.ToString("0.000"); }
        }
        /// <summary>
        /// M 값(CMYK Color mode)
        /// </summary>
        public double M
        {
            get { return m; }
            set { this.m = value; txtM.Text = this.m.ToString("0.000"); }
        }
        /// <summary>
        /// Y 값(CMYK Color mode)
        /// </summary>
        public double Y
        {
            get { return y; }
            set { this.y = value; txtY.Text = this.y.ToString("0.000"); }
        }
        /// <summary>
        /// K 값(CMYK Color mode)
        /// </summary>
        public double K
        {
            get { return k; }
            set { this.k = value; txtK.Text = this.k.ToString("0.000"); }
        }
        #endregion


        public ColorPickerView()
        {
            // The named parts used below only exist after InitializeComponent, so the handlers are
            // attached after this call.
            this.InitializeComponent();
            this.Loaded += new RoutedEventHandler(ColorPickerView_Loaded);
           

            #region LinearGradientBrush 설정
            // The gradient runs from black at the bottom-left corner to green at the top-right
            // corner.
            AdvancedRectangleGradient.EndPoint = new Point(1.0, 0.0);
            AdvancedRectangleGradient.StartPoint = new Point(0, 1.0);
            var gs = new GradientStop();
            gs.Color = Colors.Black;
            gs.Offset = 0.0;
            AdvancedRectangleGradient.GradientStops.Add(gs);
            GradientStop gs2 = new GradientStop();
            gs2.Color = Colors.Green;
            gs2.Offset = 1.0;
            AdvancedRectangleGradient.GradientStops.Add(gs2);
            #endregion


            // Builds all swatches before any color conversion. InitColors does not use
            // m_colorSpace, which is created further down.
            InitColors();

            
            rectHueMonitor.MouseLeftButtonDown += new MouseButtonEventHandler(rectHueMonitor_MouseLeftButtonDown);
            rectHueMonitor.MouseLeftButtonUp += new MouseButtonEventHandler(rectHueMonitor_MouseLeftButtonUp);
            rectHueMonitor.MouseMove += new MouseEventHandler(rectHueMonitor_MouseMove);
            rectHueMonitor.MouseLeave += new MouseEventHandler(rectHueMonitor_MouseLeave);

            rectSampleMonitor.MouseLeftButtonDown += new MouseButtonEventHandler(rectSampleMonitor_MouseLeftButtonDown);
            rectSampleMonitor.MouseLeftButtonUp += new MouseButtonEventHandler(rectSampleMonitor_MouseLeftButtonUp);
            rectSampleMonitor.MouseMove += new MouseEventHandler(rectSampleMonitor_MouseMove);
            rectSampleMonitor.MouseLeave += new MouseEventHandler(rectSampleMonitor_MouseLeave);

            // Must exist before UpdateSample, which converts through it.
            m_colorSpace = new ColorSpace();
            m_selectedHue = 0;
            // The starting point is the right edge at the top of the sample area. When the monitor
            // and sample widths are equal, this gives saturation 1 and value 1 at hue 0.
            m_sampleX = (int)rectSampleMonitor.Width;
            m_sampleY = 0;

            UpdateSample(m_sampleX, m_sampleY);

        }

        /// <summary>
        /// 다른 영역 클릭시 팝업닫기
        /// </summary>
        private void ColorPickerView_Loaded(object sender, RoutedEventArgs e)
        {
            // Removing before adding keeps a single subscription if Loaded runs more than once,
            // for example when the control is re-added to the tree. Delegates to the same method
            // on the same instance compare equal, so the removal matches.
            Application.Current.MainWindow.MouseLeftButtonDown -= new MouseButtonEventHandler(MainWindow_MouseLeftButtonDown);
            Application.Current.MainWindow.MouseLeftButtonDown += new MouseButtonEventHandler(MainWindow_MouseLeftButtonDown);

        }

        void MainWindow_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Any left click that reaches the main window handler closes the popup.
            // Grid_MouseLeftButtonDown marks clicks on its grid as handled, and handlers added
            // with += skip handled events.
            if (null != ppAll)
                ppAll.IsOpen = false;
          
        }




        #region sample part
        /// <summary>
        /// 색견본 마우스 이벤트 핸들러
        /// </summary>
        private void rectSampleMonitor_MouseLeave(object sender, MouseEventArgs e)
        {
            // Leaving the square ends the drag, so a release outside it cannot leave the flag set.
            m_sampleMouseDown = false;
        }

        private void rectSampleMonitor_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_sampleMouseDown)
            {
                // The position is relative to the monitor rectangle and truncated to whole pixels;
                // no clamping is done here.
                Point pos = e.GetPosition((UIElement)sender);

                m_sampleX = (int)(pos.X);
                m_sampleY = (int)(pos.Y);

                UpdateSample(m_sampleX, m_sampleY);
            }
        }

        private void rectSampleMonitor_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_sampleMouseDown = false;
        }

        private void rectSampleMonitor_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Set before UpdateSample writes R, G and B, so the numeric handlers ignore those
            // writes.
            m_sampleMouseDown = true;

            Point pos = e.GetPosition((UIElement)sender);

            m_sampleX = (int)(pos.X);
            m_sampleY = (int)(pos.Y);

            UpdateSample(m_sampleX, m_sampleY);
        }
        #endregion

        #region hue part
        /// <summary>
        /// 휴(Hue) 영역 마우스 이벤트 핸들러
        /// </summary>
        private void rectHueMonitor_MouseLeave(object sender, MouseEventArgs e)
        {
            m_sliderMouseDown = false;
        }

        private void rectHueMonitor_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_sliderMouseDown)
            {
                // Only the vertical position matters on the hue strip.
                int yPos = (int)e.GetPosition((UIElement)sender).Y;
                UpdateSelection(yPos);
            }
        }

        private void rectHueMonitor_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            Debug.WriteLine("Mouse Up");

            m_sliderMouseDown = false;
        }

        private void rectHueMonitor_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Set before UpdateSelection so the R, G and B writes it causes through UpdateSample
            // are ignored by the numeric handlers.
            m_sliderMouseDown = true;

            int yPos = (int)e.GetPosition((UIElement)sender).Y;
            UpdateSelection(yPos);
        }
        #endregion

        /// <summary>
        /// 색선택 버튼 이벤트 핸들러(팝업열기)
        /// </summary>
        private void ColorPickerButton_Click(object sender, RoutedEventArgs e)
        {
            // Starts from row 0 with no margin or offset, then adjusts below.
            Grid.SetRow(this.ppAll, 0);
            double height = 0;
            double leftShift = 0;

            ppAll.Margin = new Thickness(0);
            // The control's top-left corner in main-window coordinates decides where the popup
            // fits.
            var pos = this.TransformToVisual(Application.Current.MainWindow).Transform(new Point(0, 0));


            // Too close to the top to open upward: use row 2 and shift down by the tab control's
            // height.
            if (pos.Y < this.tabControl.Height)
            {
                Grid.SetRow(this.ppAll, 2);
                height = this.tabControl.Height;
            }
            // Too close to the right edge: shift left. Example: a window width of 1000 and a tab
            // width of 300 give a threshold of 700, so a control at X 750 shifts left by 245.
            if (pos.X > Application.Current.MainWindow.DesiredSize.Width - this.tabControl.Width)
                leftShift = this.tabControl.Width - 55;
            this.ppAll.RenderTransform = new TranslateTransform { X = -leftShift, Y = height };


            // Toggles, so a second click on the button closes the popup. The first tab is selected
            // on every click.
            this.ppAll.IsOpen = !this.ppAll.IsOpen;
            tabControl.SelectedIndex = 0;

        }

        /// <summary>
        /// RGB Colormode 설정
        /// </summary>
        private void NumericUpDown_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // Returns while a drag is in progress or another handler is writing fields, since
            // those writes land here too.
            if (m_sampleMouseDown || m_sliderMouseDown || changedMode) { return; }
            var upDown = sender as UpDownControl.UpDownControl;
            if (upDown != null) upDown.Focus();
            isCmykTextFocused = false;

            // With changedMode set, the writes to C, M, Y and K below trigger TextBox_TextChanged,
            // which returns at once.
            changedMode = true;
            double cTemp = 0;
            double mTemp = 0;
            double yTemp = 0;
            double kTemp = 0;

            // Converts the RGB entry and fills the four CMYK values through the ref arguments.
            m_selectedColor = m_colorSpace.CreateColorFromARGB(255, numR.Value,
                numG.Value, numB.Value, ref cTemp, ref mTemp, ref yTemp, ref kTemp);

            // Moves the hue and sample selectors to match. UpdateSample returns early under
            // changedMode, so the typed RGB values are not overwritten from the sample position.
            UpdateScreenColor(m_selectedColor);
            C = cTemp;
            M = mTemp;
            Y = yTemp;
            K = kTemp;

            SelectedColorRect.Fill = new SolidColorBrush(m_selectedColor);
            // The hex readout drops the leading hash sign; btOk_Click adds it back when forming
            // SelectedColorName.
            HexValue.Text = (m_colorSpace.GetHexCode(m_selectedColor)).Replace("#", string.Empty);
            changedMode = false;
        }

        /// <summary>
        /// Color 변환 하기 전 복사 사인 체크(CMYK Color mode)
        /// </summary>
        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Acts only on typing in a focused CMYK box, outside drags and programmatic updates.
            if (m_sampleMouseDown || m_sliderMouseDown || changedMode || !isCmykTextFocused) { return; }
            var tb = sender as TextBox;

            if (tb != null)
            {
                // Unparseable text becomes 0, and the box is rewritten in three-decimal form, for
                // example 0.5 becomes 0.500.
                double result = 0;
                try
                {
                    result = double.Parse(tb.Text);
                }
                catch
                {
                    result = 0;
                }

                tb.Text = result.ToString("0.000");
            }
            changedMode = true;

            double cTemp; double mTemp; double yTemp; double kTemp;
            // All four boxes are reread. Each failed parse yields 0, and values above 1.0 are
            // capped at 1.0, so typing 1.5 shows 1.500 but converts as 1.0.
            double.TryParse(txtC.Text, out cTemp);
            if (cTemp > 1.0) { cTemp = 1.0; } 
            double.TryParse(txtM.Text, out mTemp);
            if (mTemp > 1.0) { mTemp = 1.0; } 
            double.TryParse(txtY.Text, out yTemp);
            if (yTemp > 1.0) { yTemp = 1.0; }
            double.TryParse(txtK.Text, out kTemp);
            if (kTemp > 1.0) { kTemp = 1.0; }

            int rTemp = 0, gTemp = 0, bTemp = 0;
            // Returns the color and fills the matching channel values through the ref arguments.
            m_selectedColor = m_colorSpace.CreateColorFromCMYK(cTemp, mTemp, yTemp, kTemp, ref rTemp, ref gTemp, ref bTemp);

            // These writes reach the numeric controls while changedMode is set, so the RGB
            // handlers do not convert back.
            R = rTemp;
            G = gTemp;
            B = bTemp;

            UpdateScreenColor(m_selectedColor);

            SelectedColorRect.Fill = new SolidColorBrush(m_selectedColor);
            HexValue.Text = (m_colorSpace.GetHexCode(m_selectedColor)).Replace("#", string.Empty);
            changedMode = false;
        }

        /// <summary>
        /// 팝업닫으면서 색견본 값 기록
        /// </summary>
        private void btOk_Click(object sender, RoutedEventArgs e)
        {
            // Cleared so the SelectedColor assignment makes SetColor raise SelectColorChanged
            // rather than reload the editor from the color it just produced. It is restored
            // afterwards for outside assignments.
            isSetColor = false;

            SelectedColor = m_selectedColor;
            // The name is the hex readout with the hash sign restored.
            SelectedColorName = string.Format("{0}{1}", "#", this.HexValue.Text);
            ppAll.IsOpen = false;
            // Recorded here because SetColor's reload path, which also records recent colors, is
            // skipped while isSetColor is false.
            AddRecentColor(m_selectedColor, false);

            isSetColor = true;
        }

       
        /// <summary>
        /// 텍스트박스 값 변경 이벤트 핸들러 
        /// </summary>
        private void CmykText_GotFocus(object sender, RoutedEventArgs e)
        {
            isCmykTextFocused = true;
        }

        private void CmykText_LostFocus(object sender, RoutedEventArgs e)
        {
            isCmykTextFocused = false;
        }

        /// <summary>
        /// Maps a point in the sample square to saturation (0 at the left, 1 at the right) and
        /// value (1 at the top, 0 at the bottom). It converts with the current hue and writes RGB,
        /// CMYK, preview and hex. Example: a 200 by 200 square and point (50, 150) give saturation
        /// 0.25 and value 0.25. Under changedMode it returns at once, leaving selector placement to
        /// UpdateScreenColor.
        /// </summary>
        private void UpdateSample(int xPos, int yPos)
        {
            if (changedMode) return;
            // Offsets by half the selector's height on both axes so its center sits on the point.
            SampleSelector.SetValue(Canvas.LeftProperty, (xPos - SampleSelector.Height / 2.0));
            SampleSelector.SetValue(Canvas.TopProperty, (yPos - SampleSelector.Height / 2.0));

            float vval = 1 - (float)(yPos / rectSample.Height);
            float sval = (float)(xPos / rectSample.Width);

            int r = 0;
            int g = 0;
            int b = 0;
            double c = 0;
            double m = 0;
            double y = 0;
            double k = 0;

            m_selectedColor = m_colorSpace.ConvertHsvToRgb(
                m_selectedHue, sval, vval, ref r, ref g, ref b, ref c, ref m, ref y, ref k);

            R = r;
            G = g;
            B = b;
            C = c;
            M = m;
            Y = y;
            K = k;

            SelectedColorRect.Fill = new SolidColorBrush(m_selectedColor);
            HexValue.Text = (m_colorSpace.GetHexCode(m_selectedColor)).Replace("#", string.Empty);
            // Raised on every update, so listeners see each intermediate color during a drag.
            if (ColorSelectedPalete != null)
            {
                ColorSelectedPalete(m_selectedColor);
            }
        }

        /// <summary>
        /// Maps a y position on the hue strip to the brush for the sample square and to the hue in
        /// degrees, then reevaluates the remembered sample point. Example: a 200-high strip and y
        /// 100 give 127 after scaling to 255, position 762 for GetColorFromPosition, and hue 180.
        /// </summary>
        private void UpdateSelection(int yPos)
        {
            int value = (int)((yPos / rectHueMonitor.Height) * 255.0);
            int div = 6;
            rectSample.Fill = new SolidColorBrush(m_colorSpace.GetColorFromPosition(value * div));

            HueSelector.SetValue(Canvas.TopProperty, (yPos - HueSelector.Height / 2.0));

            m_selectedHue = (float)(yPos / rectHueMonitor.Height) * 360;

            UpdateSample(m_sampleX, m_sampleY);
        }

        /// <summary>
        /// Places both selectors for a given color. Hue sets the strip position as the height
        /// divided by 360 times the hue, and saturation and value set the square position with a
        /// 5-pixel offset. If any HSV component is NaN, nothing moves.
        /// </summary>
        private void UpdateScreenColor(Color color)
        {
            ColorSpace.hsv_color hsv = m_colorSpace.GetHueFromColor(Color.FromArgb(255, color.R, color.G, color.B));

            if (!double.IsNaN(hsv.hue) && !double.IsNaN(hsv.sat) && !double.IsNaN(hsv.val))
            {
                HueSelector.SetValue(Canvas.TopProperty,
                    (rectHueMonitor.Height / 360.0) * hsv.hue);

                // UpdateSelection also recolors the sample square, re-centers the hue selector and
                // records the hue. Example: a 180-high strip and hue 120 give y 60. Every caller
                // sets changedMode first, so the UpdateSample call inside it returns without
                // touching the fields.
                UpdateSelection((int)((rectHueMonitor.Height / 360.0) * hsv.hue));

                double sTemp = 0;
                double vTemp = 0;
                m_colorSpace.ConvertRGBToHsv(m_selectedHue, numR.Value, numG.Value, numB.Value, ref sTemp, ref vTemp);

                SampleSelector.SetValue(Canvas.LeftProperty,
                    hsv.sat * rectSample.Width - 5);
                SampleSelector.SetValue(Canvas.TopProperty,
                    (rectSample.Height - hsv.val * rectSample.Height) - 5);

            }
        }

        /// <summary>
        /// In reload mode it fills RGB, CMYK and hex from SelectedColor, repositions the selectors
        /// and records the color as recent. All of this runs under changedMode so the field
        /// handlers stay silent. Otherwise it only raises SelectColorChanged.
        /// </summary>
        protected void SetColor()
        {
            if (isSetColor)
            {
                changedMode = true;
                isCmykTextFocused = false;

                numR.Value = this.SelectedColor.R;
                numG.Value = this.SelectedColor.G;
                numB.Value = this.SelectedColor.B;

                double cTemp = 0.0;
                double mTemp = 0.0;
                double yTemp = 0.0;
                double kTemp = 0.0;

                m_selectedColor = m_colorSpace.CreateColorFromARGB(255, this.SelectedColor.R, this.SelectedColor.G, this.SelectedColor.B, ref cTemp, ref mTemp, ref yTemp, ref kTemp);
                C = cTemp;
                M = mTemp;
                Y = yTemp;
                K = kTemp;
                HexValue.Text = (m_colorSpace.GetHexCode(m_selectedColor)).Replace("#", string.Empty);

                UpdateScreenColor(this.SelectedColor);
                AddRecentColor(SelectedColor, false);

                changedMode = false;
            }
            else
            {
                if (SelectColorChanged != null)
                {
                    SelectColorChanged(SelectedColor);
                }
            }
        }

        #region Property Color Palette

        private string _selectedColorName;
        /// <summary>
        /// The setter ignores equal values; it holds the string form of the last picked color.
        /// </summary>
        public string SelectedColorName
        {
            get
            {
                return _selectedColorName;
            }

            set
            {
                if (_selectedColorName != value)
                {

                    _selectedColorName = value;

                }
            }
        }

        private ColorView _selectedColorView;

        /// <summary>
        /// Assigning a view deselects every other tracked swatch, but this setter does not set
        /// IsSelected on the new one.
        /// </summary>
        public ColorView SelectedColorView
        {
            get
            {
                return _selectedColorView;
            }

            set
            {
                if (_selectedColorView != value)
                {
                    _selectedColorView = value;

                    if (_colors != null)
                    {
                        foreach (ColorView color in _colors)
                        {
                            if (color != _selectedColorView)
                                color.IsSelected = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Raised from UpdateSample with each color produced by the sample square or the hue strip.
        /// </summary>
        public event ColorSelectedHandler ColorSelectedPalete;

        #endregion

        #region Methods Colors View Panel

        /// <summary>
        /// Panels are filled in order: standard, theme top row, five shades per theme column, then
        /// recent. Every CreateColorView call selects the new swatch, so the recent white one
        /// ends up selected.
        /// </summary>
        private void InitColors()
        {
            #region 표준(standard)

            // Each call both creates and selects a swatch, deselecting the earlier ones.
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0xC0, 0x00, 0x00)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0xFF, 0x00, 0x00)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0xFF, 0xC0, 0x00)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0xFF, 0xFF, 0x00)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0x92, 0xD0, 0x50)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0x00, 0xB0, 0x50)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0x00, 0xB0, 0xF0)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0x00, 0x70, 0xC0)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0x00, 0x20, 0x60)));
            standardPanel.AddColor(CreateColorView(Color.FromArgb(255, 0x70, 0x30, 0xA0)));

            #endregion

            #region Palette
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0xC0, 0x00, 0x00))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0xFF, 0x00, 0x00))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0xFF, 0xC0, 0x00))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0xFF, 0xFF, 0x00))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0x92, 0xD0, 0x50))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0x00, 0xB0, 0x50))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0x00, 0xB0, 0xF0))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0x00, 0x70, 0xC0))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0x00, 0x20, 0x60))));
            palettePanel.AddColor((CreateColorView(Color.FromArgb(255, 0x70, 0x30, 0xA0))));

            // Each AddPalettecolors method receives the five shades for one column.
            palettePanel.AddPalettecolors1((CreateColorView(Color.FromArgb(255, 0xFF, 0xBF, 0xBF))));
            palettePanel.AddPalettecolors1((CreateColorView(Color.FromArgb(255, 0xFF, 0x80, 0x80))));
            palettePanel.AddPalettecolors1((CreateColorView(Color.FromArgb(255, 0xFF, 0x40, 0x40))));
            palettePanel.AddPalettecolors1((CreateColorView(Color.FromArgb(255, 0x90, 0x00, 0x00))));
            palettePanel.AddPalettecolors1((CreateColorView(Color.FromArgb(255, 0x60, 0x00, 0x00))));

            palettePanel.AddPalettecolors2((CreateColorView(Color.FromArgb(255, 0xFF, 0xCC, 0xCC))));
            palettePanel.AddPalettecolors2((CreateColorView(Color.FromArgb(255, 0xFF, 0x99, 0x99))));
            palettePanel.AddPalettecolors2((CreateColorView(Color.FromArgb(255, 0xFF, 0x66, 0x66))));
            palettePanel.AddPalettecolors2((CreateColorView(Color.FromArgb(255, 0xBF, 0x00, 0x00))));
            palettePanel.AddPalettecolors2((CreateColorView(Color.FromArgb(255, 0x80, 0x00, 0x00))));

            palettePanel.AddPalettecolors3((CreateColorView(Color.FromArgb(255, 0xFF, 0xF2, 0xCC))));
            palettePanel.AddPalettecolors3((CreateColorView(Color.FromArgb(255, 0xFF, 0xE6, 0x99))));
            palettePanel.AddPalettecolors3((CreateColorView(Color.FromArgb(255, 0xFF, 0xD9, 0x66))));
            palettePanel.AddPalettecolors3((CreateColorView(Color.FromArgb(255, 0xBF, 0x90, 0x00))));
            palettePanel.AddPalettecolors3((CreateColorView(Color.FromArgb(255, 0x80, 0x60, 0x00))));

            palettePanel.AddPalettecolors4((CreateColorView(Color.FromArgb(255, 0xFF, 0xFF, 0xCC))));
            palettePanel.AddPalettecolors4((CreateColorView(Color.FromArgb(255, 0xFF, 0xFF, 0x99))));
            palettePanel.AddPalettecolors4((CreateColorView(Color.FromArgb(255, 0xFF, 0xFF, 0x66))));
            palettePanel.AddPalettecolors4((CreateColorView(Color.FromArgb(255, 0xBF, 0xBF, 0x00))));
            palettePanel.AddPalettecolors4((CreateColorView(Color.FromArgb(255, 0x80, 0x80, 0x00))));

            palettePanel.AddPalettecolors5((CreateColorView(Color.FromArgb(255, 0xE9, 0xF6, 0xDC))));
            palettePanel.AddPalettecolors5((CreateColorView(Color.FromArgb(255, 0xD3, 0xEC, 0xB9))));
            palettePanel.AddPalettecolors5((CreateColorView(Color.FromArgb(255, 0xBE, 0xE3, 0x96))));
            palettePanel.AddPalettecolors5((CreateColorView(Color.FromArgb(255, 0x6E, 0xAA, 0x2E))));
            palettePanel.AddPalettecolors5((CreateColorView(Color.FromArgb(255, 0x49, 0x72, 0x1E))));

            palettePanel.AddPalettecolors6((CreateColorView(Color.FromArgb(255, 0xBC, 0xFF, 0xDB))));
            palettePanel.AddPalettecolors6((CreateColorView(Color.FromArgb(255, 0x79, 0xFF, 0xB6))));
            palettePanel.AddPalettecolors6((CreateColorView(Color.FromArgb(255, 0x37, 0xFF, 0x92))));
            palettePanel.AddPalettecolors6((CreateColorView(Color.FromArgb(255, 0x00, 0x84, 0x3C))));
            palettePanel.AddPalettecolors6((CreateColorView(Color.FromArgb(255, 0x00, 0x58, 0x28))));

            palettePanel.AddPalettecolors7((CreateColorView(Color.FromArgb(255, 0xC9, 0xF1, 0xFF))));
            palettePanel.AddPalettecolors7((CreateColorView(Color.FromArgb(255, 0x93, 0xE2, 0xFF))));
            palettePanel.AddPalettecolors7((CreateColorView(Color.FromArgb(255, 0x5D, 0xD4, 0xFF))));
            palettePanel.AddPalettecolors7((CreateColorView(Color.FromArgb(255, 0x00, 0x84, 0xB4))));
            palettePanel.AddPalettecolors7((CreateColorView(Color.FromArgb(255, 0x00, 0x58, 0x78))));

            palettePanel.AddPalettecolors8((CreateColorView(Color.FromArgb(255, 0xBF, 0xE4, 0xFF))));
            palettePanel.AddPalettecolors8((CreateColorView(Color.FromArgb(255, 0x80, 0xCA, 0xFF))));
            palettePanel.AddPalettecolors8((CreateColorView(Color.FromArgb(255, 0x40, 0xAF, 0xFF))));
            palettePanel.AddPalettecolors8((CreateColorView(Color.FromArgb(255, 0x00, 0x54, 0x90))));
            palettePanel.AddPalettecolors8((CreateColorView(Color.FromArgb(255, 0x00, 0x2E, 0x89))));

            palettePanel.AddPalettecolors9((CreateColorView(Color.FromArgb(255, 0xD6, 0xE3, 0xFF))));
            palettePanel.AddPalettecolors9((CreateColorView(Color.FromArgb(255, 0x98, 0xBA, 0xFF))));
            palettePanel.AddPalettecolors9((CreateColorView(Color.FromArgb(255, 0x30, 0x75, 0xFF))));
            palettePanel.AddPalettecolors9((CreateColorView(Color.FromArgb(255, 0x00, 0x43, 0xC8))));
            palettePanel.AddPalettecolors9((CreateColorView(Color.FromArgb(255, 0x00, 0x2E, 0x89))));

            palettePanel.AddPalettecolors10((CreateColorView(Color.FromArgb(255, 0xE3, 0xD1, 0xF1))));
            palettePanel.AddPalettecolors10((CreateColorView(Color.FromArgb(255, 0xC7, 0xA2, 0xE3))));
            palettePanel.AddPalettecolors10((CreateColorView(Color.FromArgb(255, 0xAB, 0x74, 0xD5))));
            palettePanel.AddPalettecolors10((CreateColorView(Color.FromArgb(255, 0x54, 0x24, 0x78))));
            palettePanel.AddPalettecolors10((CreateColorView(Color.FromArgb(255, 0x38, 0x18, 0x50))));
            #endregion

            #region Recent
            // The recent strip starts with one white swatch, which is selected and recorded as the
            // current view and name.
            recentPanel.AddColor(CreateColorView(Color.FromArgb(255, 0xFF, 0xFF, 0xFF)));
            recentPanel.ColorsView[0].IsSelected = true;
            SelectedColorName = recentPanel.ColorsView[0].ColorName;
            SelectedColorView = recentPanel.ColorsView[0];



            #endregion
        }

        /// <summary>
        /// 색견본 등록정보 업데이트
        /// </summary>
        /// <param name="color"></param>
        /// <returns></returns>
        private ColorView CreateColorView(Color color)
        {

            var colorView = new ColorView { Color = color };
            colorView.Select += new SelectedColor(colorView_Select);
            // Tracking in _colors lets the deselect loop below and the SelectedColorView setter
            // reach swatches in all panels. The new swatch ends up as the only selected one.
            _colors.Add(colorView);
            foreach (var colorItem in _colors)
            {
                colorItem.IsSelected = false;
            }
            colorView.IsSelected = true;

            return colorView;
        }

        /// <summary>
        /// 색견본 선택에 의한 이벤트 핸들러
        /// </summary>
        void colorView_Select(object sender, ColorSelectEventArgs e)
        {
            // Color.ToString gives the hash-prefixed ARGB hex form, the same form AddRecentColor
            // compares swatch names against.
            SelectedColorName = e.SelectedColor.ToString();
            SelectedColorView = sender as ColorView;
            // Passes whether the clicked swatch came from the recent strip; a sender that is not a
            // ColorView counts as not recent.
            AddRecentColor(e.SelectedColor, SelectedColorView != null ? SelectedColorView.IsRecent : false);
            
            ppAll.IsOpen = false;
            // When the color differs, this assignment runs SetColor in reload mode; the event is
            // then raised here explicitly.
            SelectedColor = e.SelectedColor;
            if (SelectColorChanged != null)
            {
                SelectColorChanged(SelectedColor);
            }
        }

        /// <summary>
        /// 최근색상에 열어본 색 등록
        /// </summary>
        public void AddRecentColor(Color color, bool isRecent)
        {
            // Looks for a recent swatch whose ColorName equals the color's string form. If several
            // match, the last match wins.
            ColorView existing = null;
            foreach (ColorView colorItem in recentPanel.ColorsView)
            {
                if (colorItem.ColorName == color.ToString())
                    existing = colorItem;
            }

            if (existing == null)
            {
                // The strip holds at most 10. At exactly 10, the oldest swatch at index 0 leaves
                // both the strip and _colors before the new one is appended.
                if (recentPanel.ColorsView.Count == 10)
                {
                    _colors.Remove(recentPanel.ColorsView[0]);
                    recentPanel.ColorsView.RemoveAt(0);
                }

                // Appended at the end, so the end of the strip holds the most recent color.
                recentPanel.AddColor(CreateColorView(color));
            }
            else
            {
                // An existing entry moves to the end: it is removed from both lists and a fresh
                // view is appended.
                _colors.Remove(existing);
                recentPanel.ColorsView.Remove(existing);

                // For a recent swatch the new view uses the passed color; otherwise it reuses the
                // stored swatch's color.
                if (isRecent)
                {
                    recentPanel.AddColor(CreateColorView(color));
                }
                else
                {
                    recentPanel.AddColor(CreateColorView(existing.Color));
                }
            }
        }

        /// <summary>
        /// 색상없음 이벤트 핸들러
        /// </summary>
        private void NoColorButton_Click(object sender, RoutedEventArgs e)
        {
            // "No color" is transparent. The OK path then commits it, records it as recent and
            // closes the popup.
            m_selectedColor = Colors.Transparent;
            HexValue.Text = (m_colorSpace.GetHexCode(m_selectedColor)).Replace("#", string.Empty);
            this.btOk_Click(sender, e);
        }
        #endregion

        /// <summary>
        /// Numeric값 변경 이벤트 핸들러
        /// </summary>
        private void RgbValue_ValueChanged(object sender, EventArgs e)
        {
            // Same conversion and guards as NumericUpDown_ValueChanged, for a handler with a plain
            // EventArgs signature.
            if (m_sampleMouseDown || m_sliderMouseDown || changedMode) { return; }
            var upDown = sender as UpDownControl.UpDownControl;
            if (upDown != null) upDown.Focus();
            isCmykTextFocused = false;

            changedMode = true;
            double cTemp = 0;
            double mTemp = 0;
            double yTemp = 0;
            double kTemp = 0;

            m_selectedColor = m_colorSpace.CreateColorFromARGB(255, numR.Value,
                numG.Value, numB.Value, ref cTemp, ref mTemp, ref yTemp, ref kTemp);

            UpdateScreenColor(m_selectedColor);
            C = cTemp;
            M = mTemp;
            Y = yTemp;
            K = kTemp;

            SelectedColorRect.Fill = new SolidColorBrush(m_selectedColor);
            HexValue.Text = (m_colorSpace.GetHexCode(m_selectedColor)).Replace("#", string.Empty);
            changedMode = false;
        }

        private void Grid_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Marked handled so the click stops bubbling further, and handlers added with += on
            // ancestors skip it.
            e.Handled = true;
        }

        public void Close()
        {
            // Closes the popup without committing the working color.
            this.ppAll.IsOpen = false;
        }
    }
}
