/*
 * A ribbon button that either runs a command or opens a drop-down popup of its child items,
 * depending on IsCanPressed. A mouse press sets IsPressed and then takes one of two paths. On the
 * command path, DoCommandTick runs the command once, or keeps re-running it on a short Storyboard
 * loop while IsPressed stays true and IsRepeating is set. On the popup path, the press toggles
 * IsOpenPopup. Hovering a MenuItem-role button that has items opens its popup and notifies an
 * ApplicationMenu parent. GetKeyTips builds a key-tip tree whose action opens the popup and runs
 * the command later, through the dispatcher. The popup, parentControl and IsOpenPopup members used
 * here are inherited from RibbonBaseItemsControl.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.ComponentModel;

namespace VELDATIX.Ribbon
{
    [LicenseProvider(typeof(VELDATIX.Ribbon.Common.VELDATIXLicenseProvider))]
    public class RibbonButton : RibbonBaseItemsControl
    {
        static RibbonButton()
        {
            // Makes the theme look up the default style and template by this type rather than by
            // the base class.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonButton), new FrameworkPropertyMetadata(typeof(RibbonButton)));
        }

        /// <summary>
        /// Header text part from the template. It is null when the template has no PART_Header, and
        /// the cast throws if that part is not a TextBlock.
        /// </summary>
        private TextBlock labelControl = null;

        private const string PartPopupName = "PART_Popup";
        private const string PartHeaderName = "PART_Header";
        /// <summary>
        /// Backing delegate for the Pressed event. It is invoked with null EventArgs each time the
        /// command path runs.
        /// </summary>
        private EventHandler eventPressed = null;

        public RibbonButton()
        {
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // Both parts are optional. Without PART_Popup, no close-on-click handler is attached
            // and StaysOpen is never synced.
            popup = (Popup)this.GetTemplateChild(PartPopupName);
            labelControl = (TextBlock)this.GetTemplateChild(PartHeaderName);
            if (popup != null)
                popup.MouseDown+=new MouseButtonEventHandler(popup_MouseDown);
        }

        /// <summary>
        /// MouseDown bubbling up from the popup content lands here. Preview events tunnel first, so
        /// a press on an item inside the drop-down runs that item's own OnPreviewMouseDown before
        /// this handler closes the popup.
        /// </summary>
        void popup_MouseDown(object sender, MouseButtonEventArgs e)
        {
            IsOpenPopup = false;
        }


        /// <summary>
        /// Default is ButtonDropDown. Only MenuItem changes behaviour in this class: it opens the
        /// popup on hover in OnMouseEnter.
        /// </summary>
        public static readonly DependencyProperty RoleProperty = DependencyProperty.Register("Role",
            typeof(RibbonButtonRole), typeof(RibbonButton), new PropertyMetadata(RibbonButtonRole.ButtonDropDown));
        public RibbonButtonRole Role
        {
            get { return (RibbonButtonRole)GetValue(RoleProperty); }
            set { SetValue(RoleProperty, value); }
        }

        public static readonly DependencyProperty PartVisibilityProperty = DependencyProperty.Register("PartVisibility",
            typeof(RibbonButtonPartVisibility), typeof(RibbonButton), new PropertyMetadata(RibbonButtonPartVisibility.HeaderOnly));
        public RibbonButtonPartVisibility PartVisibility
        {
            get { return (RibbonButtonPartVisibility)GetValue(PartVisibilityProperty); }
            set { SetValue(PartVisibilityProperty, value); }
        }

        public static readonly DependencyProperty ImagePositionProperty = DependencyProperty.Register("ImagePosition",
            typeof(RibbonButtonPartAlignment), typeof(RibbonButton), new PropertyMetadata(RibbonButtonPartAlignment.Left));
        public RibbonButtonPartAlignment ImagePosition
        {
            get { return (RibbonButtonPartAlignment)GetValue(ImagePositionProperty); }
            set { SetValue(ImagePositionProperty, value); }
        }

        public static readonly DependencyProperty ExpanderPositionProperty = DependencyProperty.Register("ExpanderPosition",
            typeof(RibbonButtonPartAlignment), typeof(RibbonButton), new PropertyMetadata(RibbonButtonPartAlignment.Right));
        public RibbonButtonPartAlignment ExpanderPosition
        {
            get { return (RibbonButtonPartAlignment)GetValue(ExpanderPositionProperty); }
            set { SetValue(ExpanderPositionProperty, value); }
        }

        /// <summary>
        /// When true, a press keeps re-running the command on a 10 ms Storyboard loop until
        /// IsPressed becomes false.
        /// </summary>
        public static readonly DependencyProperty IsRepeatingProperty = DependencyProperty.Register("IsRepeating",
            typeof(bool), typeof(RibbonButton), new PropertyMetadata(false, null));
        public bool IsRepeating
        {
            get { return (bool)GetValue(IsRepeatingProperty); }
            set { SetValue(IsRepeatingProperty, value); }
        }

        public static readonly DependencyProperty IsCheckedProperty = DependencyProperty.Register("IsChecked",
            typeof(bool), typeof(RibbonButton));
        public bool IsChecked
        {
            get { return (bool)GetValue(IsCheckedProperty); }
            set { SetValue(IsCheckedProperty, value); }
        }

        public static readonly DependencyProperty IsCheckableProperty = DependencyProperty.Register("IsCheckable",
            typeof(bool), typeof(RibbonButton));
        public bool IsCheckable
        {
            get { return (bool)GetValue(IsCheckableProperty); }
            set { SetValue(IsCheckableProperty, value); }
        }

        /// <summary>
        /// Set on every preview mouse-down. It is cleared on mouse-up and on mouse-leave, and that
        /// clearing is what ends a repeating loop.
        /// </summary>
        public static readonly DependencyProperty IsPressedProperty = DependencyProperty.Register("IsPressed",
            typeof(bool), typeof(RibbonButton));
        public bool IsPressed
        {
            get { return (bool)GetValue(IsPressedProperty); }
            set { SetValue(IsPressedProperty, value); }
        }

        /// <summary>
        /// Chooses the path taken in OnPreviewMouseDown. When true, the press runs the command.
        /// When false, the press toggles the popup.
        /// </summary>
        public static readonly DependencyProperty IsCanPressedProperty = DependencyProperty.Register("IsCanPressed",
            typeof(bool), typeof(RibbonButton));
        public bool IsCanPressed
        {
            get { return (bool)GetValue(IsCanPressedProperty); }
            set { SetValue(IsCanPressedProperty, value); }
        }

        public static readonly DependencyProperty ShowExpanderProperty = DependencyProperty.Register("ShowExpander",
            typeof(bool), typeof(RibbonButton));
        public bool ShowExpander
        {
            get { return (bool)GetValue(ShowExpanderProperty); }
            set { SetValue(ShowExpanderProperty, value); }
        }

        public static readonly DependencyProperty ShowImageBaccgroundOnPopupProperty = DependencyProperty.Register("ShowImageBaccgroundOnPopup",
            typeof(bool), typeof(RibbonButton), new PropertyMetadata(true));
        public bool ShowImageBaccgroundOnPopup
        {
            get { return (bool)GetValue(ShowImageBaccgroundOnPopupProperty); }
            set { SetValue(ShowImageBaccgroundOnPopupProperty, value); }
        }

        public static readonly DependencyProperty ImageProperty = DependencyProperty.Register("Image",
            typeof(ImageSource), typeof(RibbonButton));
        public ImageSource Image
        {
            get { return (ImageSource)GetValue(ImageProperty); }
            set { SetValue(ImageProperty, value); }
        }


        /// <summary>
        /// Defaults are the shared SystemColors brushes, so a button with no style override follows
        /// the system palette.
        /// </summary>
        public static readonly DependencyProperty HoverBackgroundProperty = DependencyProperty.Register("HoverBackground",
            typeof(Brush), typeof(RibbonButton), new PropertyMetadata(SystemColors.ControlLightBrush));
        public Brush HoverBackground
        {
            get { return (Brush)GetValue(HoverBackgroundProperty); }
            set { SetValue(HoverBackgroundProperty, value); }
        }

        public static readonly DependencyProperty HoverBorderBrushProperty = DependencyProperty.Register("HoverBorderBrush",
            typeof(Brush), typeof(RibbonButton), new PropertyMetadata(SystemColors.ControlBrush));
        public Brush HoverBorderBrush
        {
            get { return (Brush)GetValue(HoverBorderBrushProperty); }
            set { SetValue(HoverBorderBrushProperty, value); }
        }

        public static readonly DependencyProperty PressedBackgroundProperty = DependencyProperty.Register("PressedBackground",
            typeof(Brush), typeof(RibbonButton), new PropertyMetadata(SystemColors.ControlDarkBrush));
        public Brush PressedBackground
        {
            get { return (Brush)GetValue(PressedBackgroundProperty); }
            set { SetValue(PressedBackgroundProperty, value); }
        }

        /// <summary>
        /// Registered without a CLR wrapper in this class. It is read or set through GetValue or
        /// SetValue, or through bindings and styles. The default is 1.5 on every corner.
        /// </summary>
        public static readonly DependencyProperty CornerRadiusProperty = DependencyProperty.Register(
            "CornerRadius", typeof(CornerRadius), typeof(RibbonButton), new PropertyMetadata(new CornerRadius(1.5)));


        /// <summary>
        /// Command, CommandParameter and CommandTarget follow the usual WPF command-source trio.
        /// They are consumed only by DoCommand.
        /// </summary>
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command",
            typeof(ICommand), typeof(RibbonButton));
        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter",
            typeof(object), typeof(RibbonButton), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
        public static readonly DependencyProperty CommandTargetProperty = DependencyProperty.Register("CommandTarget",
            typeof(IInputElement), typeof(RibbonButton));

        [Bindable(true), Category("Action"), Localizability(LocalizationCategory.NeverLocalize)]
        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        [Bindable(true), Category("Action"), Localizability(LocalizationCategory.NeverLocalize)]
        public object CommandParameter
        {
            get { return GetValue(CommandParameterProperty); }
            set { SetValue(CommandParameterProperty, value); }
        }

        [Bindable(true), Category("Action")]
        public IInputElement CommandTarget
        {
            get { return (IInputElement)GetValue(CommandTargetProperty); }
            set { SetValue(CommandTargetProperty, value); }
        }

        /// <summary>
        /// base.OnPreviewMouseDown is not called here. On the popup path, a closed popup opens only
        /// when the button has items, and an open one always closes. For example, the first press
        /// on a button with items opens it and the second closes it, while a button with no items
        /// stays closed.
        /// </summary>
        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            // Set before the branch, so that a repeating Storyboard started just below already
            // sees the button as pressed when it completes.
            IsPressed = true;
            if (IsCanPressed)
                DoCommandTick();
            else
            {
                if (IsOpenPopup)
                    IsOpenPopup = false;
                else
                    IsOpenPopup = HasItems;
            }
            // Keeping StaysOpen equal to IsOpenPopup stops the Popup's own outside-click handling
            // from closing a drop-down that this press just opened.
            if (popup != null)
                popup.StaysOpen = IsOpenPopup;
        }

        protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseUp(e);
            IsPressed = false;
        }

        protected override void OnMouseEnter(MouseEventArgs e)
        {
            base.OnMouseEnter(e);
            // Hover-opening is limited to MenuItem-role buttons with items, so plain drop-down
            // buttons still need a press.
            if (HasItems && Role == RibbonButtonRole.MenuItem)
            {
                IsOpenPopup = true;
                // The ApplicationMenu parent is handed this button through OpeningPopup when its
                // submenu opens on hover.
                if (Parent is ApplicationMenu)
                {
                    ((ApplicationMenu)Parent).OpeningPopup(this);
                }
            }
        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
            // Leaving closes the popup and clears IsPressed, which also stops any repeating
            // command loop.
            IsOpenPopup = false;
            IsPressed = false;
        }

        /// <summary>
        /// Closing the popup, extends...
        /// </summary>
        public override void ClosingPopup()
        {
            base.ClosingPopup();
            // Closing walks up through parentControl, so dismissing a nested sub-menu also closes
            // every ancestor drop-down.
            if (parentControl != null)
            {
                parentControl.ClosingPopup();
            }
        }

        void DoCommand()
        {
            if (Command != null)
            {
                RoutedCommand command = Command as RoutedCommand;
                // This stores the button itself as a local value of CommandTarget. Later calls
                // then find it already set and keep using it.
                if (CommandTarget == null) CommandTarget = this;
                // A routed command runs against CommandTarget only when it can execute. A
                // non-routed command goes through ICommand.Execute with only the parameter, with
                // no CanExecute check.
                if (command != null)
                {
                    if (command.CanExecute(CommandParameter, CommandTarget))
                        command.Execute(CommandParameter, CommandTarget);
                }
                else
                {
                    Command.Execute(CommandParameter);
                }
            }
        }

        void DoCommandTick()
        {
            // The Storyboard has no children and lasts 10 ms, so it serves only as a timer. Each
            // Completed restarts the same Storyboard while IsPressed holds. The first run
            // therefore comes after the first 10 ms, and the pace follows the animation clock.
            if (IsRepeating)
            {
                Storyboard sb = new Storyboard();
                sb.Duration = TimeSpan.FromSeconds(0.010);
                sb.Completed += (d, e) =>
                {
                    if (IsPressed)
                    {
                        // In the repeating path, Pressed is raised before each command run. In the
                        // single path below, it is raised after the run.
                        if (eventPressed != null)
                        {
                            eventPressed(this, null);
                        }
                        DoCommand();
                        sb.Begin(this);
                    }
                };
                sb.Begin(this);
            }
            else
            {
                DoCommand();
                if (eventPressed != null)
                {
                    eventPressed(this, null);
                }
            }
        }
        /// <summary>
        /// Explicit accessors store subscribers in eventPressed. DoCommandTick raises that delegate
        /// directly, with a null EventArgs.
        /// </summary>
        public event EventHandler Pressed
        {
            add { eventPressed += value; }
            remove { eventPressed -= value; }
        }

        public override KeyTip GetKeyTips()
        {
            // KeyTipsController fills kt from this button. A null DependencyObject afterwards
            // means no key tip applies, and the method then returns null.
            KeyTip kt = new KeyTip();
            KeyTipsController.GetKeyTips(this, kt);
            if (kt.DependencyObject != null)
            {
                kt.Action = DelegateActionTimeDelay;
                // Child tips are built from Items only when the controller added none. Only items
                // that yield a key tip are added.
                if (kt.Items.Count == 0)
                {
                    foreach (object item in Items)
                    {
                        KeyTip key = new KeyTip();
                        KeyTipsController.GetKeyTips(item as DependencyObject, key);
                        if (key.DependencyObject != null)
                            kt.Items.Add(key);
                    }
                }
                return kt;
            }
            else
                return null;
        }

        private void DelegateActionTimeDelay()
        {
            // BeginInvoke queues the work on the dispatcher. The key-tip handling that called this
            // action finishes before the popup opens and the command runs.
            this.Dispatcher.BeginInvoke(new System.Threading.ThreadStart(ActionTimeDelay));
        }

        private void ActionTimeDelay()
        {
            // Key-tip activation opens the popup whenever there are items, and then runs the
            // command tick regardless of IsCanPressed. This differs from the mouse path, which
            // picks only one of the two.
            IsOpenPopup = HasItems;
            DoCommandTick();
        }
    }
}
