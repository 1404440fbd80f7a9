/*
 * Makes a borderless, transparent window that does its own dragging, edge resizing and close,
 * minimize and maximize handling in place of the system frame. The static constructor registers
 * the header dependency properties and the three routed commands, and binds the commands at class
 * level so every RibbonWindow handles them. A left press on a title element either drags the
 * window or toggles maximize; a press on the control-box element within one pixel of an edge
 * records that edge in iSection, sets _isResizing and captures the mouse. OnMouseMove then
 * recomputes the bounds from the pointer until a button release or lost capture clears
 * _isResizing.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using VELDATIX.Shared.ColorSchemes;
using VELDATIX.Shared.Utils;
using System.Windows.Interop;

namespace VELDATIX.Ribbon
{
    /// <summary>
    /// LicenseManager.Validate in the instance constructor uses this provider; if validation fails
    /// it throws, so no window is built.
    /// </summary>
    [LicenseProvider(typeof(Common.VELDATIXLicenseProvider))]
    public class RibbonWindow : Window
    {
        /// <summary>
        /// Window commands
        /// </summary>
        public static RoutedCommand CloseWindowCommand;
        public static RoutedCommand MinimizeWindowCommand;
        public static RoutedCommand MaximizeWindowCommand;
        /// <summary>
        /// These names are compared with the Name of the element actually clicked
        /// (e.OriginalSource), so they must match the element names in the window's style template.
        /// </summary>
        private string TitleBarName = "RibbonNCA";
        private string CaptionName = "WindowCaption";
        private string cMenuId = "cmControlBox";

        /// <summary>
        /// Mouse moving
        /// </summary>
        private enum Section
        {
            /// <summary>
            /// The numbers run clockwise from TopLeft = 0 to Left = 7, with Center = 8, but this
            /// class compares sections only by name.
            /// </summary>
            Center = 8,
            Left = 7,
            Bottom = 5,
            Right = 3,
            Top = 1,
            BottomLeft = 6,
            BottomRight = 4,
            TopLeft = 0,
            TopRight = 2
        }
        /// <summary>
        /// Set on mouse down and read by OnMouseMove, so the edge being dragged stays fixed for the
        /// whole resize even if the pointer leaves the border band.
        /// </summary>
        private Section iSection = Section.Center;
        /// <summary>
        /// True only between a resize-starting press and the button release or loss of capture;
        /// OnMouseMove resizes only while it is set.
        /// </summary>
        private bool _isResizing;
        /// <summary>
        /// Dependency property registration
        /// </summary>
        public static readonly DependencyProperty HeaderContentProperty;
        public static readonly DependencyProperty HeaderBackgroundProperty;
        
        /// <summary>
        /// static RibbonWindow constructor.  
        /// Here all dependency properties, commands, and DefaultStyleKey are initialized.
        /// </summary>
        static RibbonWindow()
        {
            HeaderContentProperty = DependencyProperty.Register("HeaderContent", typeof(object), typeof(RibbonWindow), new UIPropertyMetadata(null));
            // The default is the system active-caption brush, so the header follows the system
            // colors until HeaderBackground is set.
            HeaderBackgroundProperty = DependencyProperty.Register("HeaderBackground", typeof(Brush), typeof(RibbonWindow), new UIPropertyMetadata(SystemColors.ActiveCaptionBrush));
            ColorScheme.Scheme = Scheme.Blue;
            // Makes theme style lookup use RibbonWindow as its key instead of the inherited Window
            // style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonWindow), new FrameworkPropertyMetadata(typeof(RibbonWindow)));

            CloseWindowCommand = new RoutedCommand("Close",typeof(RibbonWindow));
            MinimizeWindowCommand = new RoutedCommand("Minimize",typeof(RibbonWindow));
            MaximizeWindowCommand = new RoutedCommand("Maximize",typeof(RibbonWindow));

            // Class-level bindings apply to all instances, so the static handlers get the
            // executing window as sender.
            CommandBinding cDown = new CommandBinding(CloseWindowCommand, c_Executed);
            CommandBinding cMinimize = new CommandBinding(MinimizeWindowCommand, cMinimize_Executed);
            CommandBinding cMaximize = new CommandBinding(MaximizeWindowCommand, cMaximize_Executed);
            CommandManager.RegisterClassCommandBinding(typeof(RibbonWindow), cDown);
            CommandManager.RegisterClassCommandBinding(typeof(RibbonWindow), cMinimize);
            CommandManager.RegisterClassCommandBinding(typeof(RibbonWindow), cMaximize);
        }

        public RibbonWindow() 
        {
            // Validate the license
            LicenseManager.Validate(this.GetType());

            // Ensure that RibbonWindow is non-rectangular
            this.AllowsTransparency = true;
            // WPF requires WindowStyle.None for a window with AllowsTransparency; without the
            // system frame, this class must supply dragging and resizing itself.
            this.WindowStyle = WindowStyle.None;

            // These minimums are also the lower clamps in the resize math in OnMouseMove.
            this.MinWidth = 80;
            this.MinHeight = 30;

            this.Loaded += new RoutedEventHandler(RibbonWindow_Loaded);
            // Assigns a resource reference, not a fixed style, so the style keyed "RibbonWindowS"
            // is looked up in the resources and updates if that resource changes.
            this.SetValue(StyleProperty, new DynamicResourceExtension("RibbonWindowS").ProvideValue(null));           
        }
        
        /// <summary>
        /// Optumized to RenderMode to SoftWare to avoid black box issues
        /// </summary>
        /// <param name="d"></param>
        /// <param name="e"></param>
        void RibbonWindow_Loaded(object d, RoutedEventArgs e)
        {
            // Done on Loaded because the window's HwndSource exists only after it is shown; the
            // software-only setting affects this window alone.
            HwndSource hwndSource = (HwndSource)HwndSource.FromVisual(this);
            HwndTarget hwndSourceTarget = hwndSource.CompositionTarget;
            hwndSourceTarget.RenderMode = RenderMode.SoftwareOnly;
        }
        
        #region Properties

        /// <summary>
        /// The header content of the ribbon
        /// </summary>
        public object HeaderContent
        {
            get { return GetValue(HeaderContentProperty); }
            set { SetValue(HeaderContentProperty, value); }
        }
        
        /// <summary>
        /// The header background of the ribbon
        /// </summary>
        public Brush HeaderBackground
        {
            get { return (Brush)GetValue(HeaderBackgroundProperty); }
            set { SetValue(HeaderBackgroundProperty, value); }
        }

        #endregion

        #region Conditions

        /// <summary>
        /// To Drag, cahnge size/position, and unrestore the window
        /// </summary>
        /// <param name="e">The mouse button event arguments.</param>
        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonDown(e);

            if (e.OriginalSource is FrameworkElement)
            {
                FrameworkElement elem = (e.OriginalSource as FrameworkElement);
                if (elem.Name == TitleBarName || elem.Name == CaptionName)
                {
                    // One click starts a drag while the button is down; a double click runs
                    // MaximizeWindowCommand, which goes through the class binding to
                    // cMaximize_Executed.
                    if (e.ClickCount == 1)
                    { DragMove(); }
                    else if (e.ClickCount == 2) { MaximizeWindowCommand.Execute(null, this); }
                }
                else if (elem.Name == cMenuId)
                {
                    // A resize starts only if the press lands in the one-pixel edge band and
                    // resizing is allowed; presses in the center fall through untouched.
                    iSection = GetMouseLocation();
                    if (iSection != Section.Center && ResizeMode != ResizeMode.NoResize)
                    {
                        _isResizing = true;

                        // Copies the rendered size into Width and Height so the resize arithmetic
                        // starts from real numbers even when the window was sized automatically.
                        Width = ActualWidth;
                        Height = ActualHeight;
                        // Capture keeps mouse moves coming after the pointer leaves the window;
                        // Handled stops the press from reaching other elements.
                        CaptureMouse();
                        e.Handled = true;
                    }
                }
            }
        }
        
        /// <summary>
        /// Release the mouse
        /// </summary>
        /// <param name="e">The mouse button event arguments.</param>
        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);

            if (_isResizing)
            {
                _isResizing = false;
                // Releasing capture also raises OnLostMouseCapture, which clears the flag again.
                this.ReleaseMouseCapture();
            }
        }

        /// <summary>
        /// Release the mouse
        /// </summary>
        /// <param name="e">The mouse args.</param>
        protected override void OnLostMouseCapture(MouseEventArgs e)
        {
            base.OnLostMouseCapture(e);
            // Also covers capture taken away by something else, so OnMouseMove stops resizing even
            // when no button-up arrives.
            _isResizing = false;
        }
        
        /// <summary>
        /// Resizing
        /// </summary>
        /// <param name="e">The mouse args.</param>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (e.LeftButton == MouseButtonState.Pressed && _isResizing)
            {
                var NativePos = NativeMethods.GetMousePosition(null);
                switch (iSection)
                {
                    case Section.TopLeft:
                        // The right edge stays fixed as the left edge follows the pointer: Left
                        // 100, Width 500, pointer X 90 gives Width 510 and Left 90. At the
                        // minimum, Left does not move: with pointer X 560, 500 + 100 - 560 = 40 is
                        // clamped to 80 and Left stays 100.
                        Width = Math.Max(MinWidth, Width + Left - NativePos.X);
                        Left = (Width == MinWidth ? Left : NativePos.X);
                        Height = Math.Max(MinHeight, Height + Top - NativePos.Y);
                        Top = (Height == MinHeight ? Top : NativePos.Y);
                        break;
                    case Section.BottomRight:
                        // The right and bottom edges follow the pointer from the fixed origin:
                        // Left 100, pointer X 700 gives Width 600, floored at MinWidth.
                        Width = Math.Max(MinWidth, NativePos.X - Left);
                        Height = Math.Max(MinHeight, NativePos.Y - Top);
                        break;
                    case Section.TopRight:
                        Width = Math.Max(MinWidth, NativePos.X - Left);
                        Height = Math.Max(MinHeight, Height + Top - NativePos.Y);
                        // As with the left edge, Top moves only while the height is above
                        // MinHeight, so the window is not pushed down at the minimum.
                        Top = (Height == MinHeight ? Top : NativePos.Y);
                        break;
                    case Section.BottomLeft:
                        Width = Math.Max(MinWidth, Width + Left - NativePos.X);
                        Left = (Width == MinWidth ? Left : NativePos.X);
                        Height = Math.Max(MinHeight, NativePos.Y - Top);
                        break;
                    case Section.Left:
                        Width = Math.Max(MinWidth, Width + Left - NativePos.X);
                        Left = (Width == MinWidth ? Left : NativePos.X);
                        break;
                    case Section.Right:
                        Width = Math.Max(MinWidth, NativePos.X - Left);
                        break;
                    case Section.Top:
                        Height = Math.Max(MinHeight, Height + Top - NativePos.Y);
                        Top = (Height == MinHeight ? Top : NativePos.Y);
                        break;
                    case Section.Bottom:
                        Height = Math.Max(MinHeight, NativePos.Y - Top);
                        break;
                }
            }
            else if (ResizeMode != ResizeMode.NoResize)
            {
                // When no resize is running, the cursor previews the edge under the pointer, and
                // Center resets it to the arrow.
                switch (GetMouseLocation())
                {
                    case Section.TopLeft: Cursor = Cursors.SizeNWSE; break;
                    case Section.BottomRight: Cursor = Cursors.SizeNWSE; break;
                    case Section.TopRight: Cursor = Cursors.SizeNESW; break;
                    case Section.BottomLeft: Cursor = Cursors.SizeNESW; break;
                    case Section.Right: Cursor = Cursors.SizeWE; break;
                    case Section.Left: Cursor = Cursors.SizeWE; break;
                    case Section.Top: Cursor = Cursors.SizeNS; break;
                    case Section.Bottom: Cursor = Cursors.SizeNS; break;
                    case Section.Center: Cursor = Cursors.Arrow; break;
                }
            }
        }
        
        /// <summary>
        /// Gets the mouse location.
        /// </summary>
        /// <returns></returns>
        private Section GetMouseLocation()
        {
            // The position is compared with ActualWidth and ActualHeight, so it is taken relative
            // to this window.
            var NativePos = NativeMethods.GetMousePosition(this);
            // A one-pixel band: with ActualWidth 500, X 499.5 is at least 499 and falls on the
            // right edge, while X 498 is center.
            int border = 1;
        
            // Corners are tested before single edges, so a corner pixel resolves to the corner
            // section.
            if (NativePos.X < border && NativePos.Y < border)
                return Section.TopLeft;
            else if (NativePos.X >= ActualWidth - border && NativePos.Y >= ActualHeight - border)
                return Section.BottomRight;
            else if (NativePos.X < border && NativePos.Y >= ActualHeight - border)
                return Section.BottomLeft;
            else if (NativePos.X >= ActualWidth - border && NativePos.Y < border)
                return Section.TopRight;
            else if (NativePos.X < border)
                return Section.Left;
            else if (NativePos.X >= ActualWidth - border)
                return Section.Right;
            else if (NativePos.Y < border)
                return Section.Top;
            else if (NativePos.Y >= ActualHeight - border && NativePos.Y <= ActualHeight)
                return Section.Bottom;
            else
                return Section.Center;
        }
        
        #endregion Conditions

        #region Commands

        /// <summary>
        /// Close Ribbon Window Command
        /// </summary>
        private static void c_Executed(object d, ExecutedRoutedEventArgs e)
        {
            (d as Window).Close();
        }

        /// <summary>
        /// Minimize Ribbon Window Command
        /// </summary>
        private static void cMinimize_Executed(object d, ExecutedRoutedEventArgs e)
        {
            (d as Window).WindowState = WindowState.Minimized;
        }

        /// <summary>
        /// Maximize Ribbon Window Command
        /// </summary>
        private static void cMaximize_Executed(object d, ExecutedRoutedEventArgs e)
        {
            // Only switches between Normal and Maximized; a minimized window is left as it is.
            var w = (d as Window);
            if (w.WindowState == WindowState.Maximized)
            {
                w.WindowState = WindowState.Normal;
            }
            else if (w.WindowState == WindowState.Normal)
            {
                w.WindowState = WindowState.Maximized;
            }
        }

        #endregion Commands
    }
}
