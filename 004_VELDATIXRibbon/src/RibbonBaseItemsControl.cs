/*
 * Abstract base for ribbon item containers that tracks a popup open state, links child ribbon
 * controls to their parent and closes popups when focus or the window is lost. Setting IsOpenPopup
 * to true calls OpeningPopup, and setting it to false calls ClosingPopup. Subclasses override
 * these hooks. Mouse-downs anywhere in the window reach every nested ribbon control, and a control
 * closes its popup when the click lands outside its bounds. Key tips are found by searching the
 * visual tree for the first element that has one.
 */
#pragma warning disable 1591

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace VELDATIX.Ribbon
{
    public abstract class RibbonBaseItemsControl : HeaderedItemsControl, IKeyNavigate
    {
        internal Popup popup;
        /// <summary>
        /// Assigned by the container that adopts this control, whether through template
        /// application, ItemsSource, AddChild or an Items addition; only RibbonBaseItemsControl
        /// children receive it.
        /// </summary>
        internal RibbonBaseItemsControl parentControl;

        public static readonly DependencyProperty ShowHeaderProperty =
            DependencyProperty.Register("ShowHeader", typeof(bool), typeof(RibbonBaseItemsControl), new PropertyMetadata(true));


        public bool ShowHeader
        {
            get { return (bool)this.GetValue(ShowHeaderProperty); }
            set { this.SetValue(ShowHeaderProperty, value); }
        }
        
        // Using a DependencyProperty as the backing store for IsOpenPopup.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty IsOpenPopupProperty =
            DependencyProperty.Register("IsOpenPopup", typeof(bool), typeof(RibbonBaseItemsControl), new PropertyMetadata(false, IsOpenPopupPropertyChangedCallback));

        public bool IsOpenPopup
        {
            get { return (bool)GetValue(IsOpenPopupProperty); }
            set { SetValue(IsOpenPopupProperty, value); }
        }

        public static readonly DependencyProperty HeaderBackgroundProperty =
            DependencyProperty.Register("HeaderBackground", typeof(Brush), typeof(RibbonBaseItemsControl), new PropertyMetadata(SystemColors.ControlBrush));

        public Brush HeaderBackground
        {
            get { return (Brush)GetValue(HeaderBackgroundProperty); }
            set { SetValue(HeaderBackgroundProperty, value); }
        }

        public static readonly DependencyProperty HeaderForegroundProperty =
            DependencyProperty.Register("HeaderForeground", typeof(Brush), typeof(RibbonBaseItemsControl), new PropertyMetadata(SystemColors.ControlTextBrush));


        public Brush HeaderForeground
        {
            get { return (Brush)GetValue(HeaderForegroundProperty); }
            set { SetValue(HeaderForegroundProperty, value); }
        }

        public static readonly DependencyProperty HeaderHorizontalAlignmentProperty =
            DependencyProperty.Register("HeaderHorizontalAlignment", typeof(HorizontalAlignment), typeof(RibbonBaseItemsControl), new PropertyMetadata(HorizontalAlignment.Left));


        public HorizontalAlignment HeaderHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(HeaderHorizontalAlignmentProperty); }
            set { SetValue(HeaderHorizontalAlignmentProperty, value); }
        }

        public static readonly DependencyProperty HeaderVerticalAlignmentProperty =
            DependencyProperty.Register("HeaderVerticalAlignment", typeof(VerticalAlignment), typeof(RibbonBaseItemsControl), new PropertyMetadata(VerticalAlignment.Center));

        public VerticalAlignment HeaderVerticalAlignment
        {
            get { return (VerticalAlignment)GetValue(HeaderVerticalAlignmentProperty); }
            set { SetValue(HeaderVerticalAlignmentProperty, value); }
        }

        public Popup Popup
        {
            get { return popup; }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The window may be null if the control is not yet hosted in a window, and then no
            // window-wide closing is wired up.
            var window = Window.GetWindow(this);
            if (window != null)
            {
                window.Deactivated += Closingpopup;
                // A preview handler runs before descendants handle the click, so this control sees
                // every mouse-down in the window.
                Mouse.AddPreviewMouseDownHandler(window, OnWindowMouseDown);
            }

            if (this.Items != null)
            {
                foreach (var item in this.Items)
                {
                    if (item is RibbonBaseItemsControl)
                        (item as RibbonBaseItemsControl).parentControl = this;
                }
            }
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            ClosingPopup();
        }

        protected override void OnItemsSourceChanged(System.Collections.IEnumerable oldValue, System.Collections.IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
            // A cleared source has nothing to adopt, and only ribbon controls get this as their parent.
            if (newValue != null)
                foreach (var item in newValue)
                {
                    if (item is RibbonBaseItemsControl)
                        (item as RibbonBaseItemsControl).parentControl = this;
                }
        }

        protected override void AddChild(object value)
        {
            // Only a RibbonBaseItemsControl child gets this as its parent.
            base.AddChild(value);
            if (value is RibbonBaseItemsControl)
                (value as RibbonBaseItemsControl).parentControl = this;
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            // Removals and resets carry no NewItems, so only additions are handled, and only added
            // ribbon controls get this as their parent.
            if (e.NewItems != null)
                foreach (var item in e.NewItems)
                {
                    if (item is RibbonBaseItemsControl)
                        (item as RibbonBaseItemsControl).parentControl = this;
                }
        }

        public virtual void ClosingPopup()
        {
            // The guard makes the reentrant call from the IsOpenPopup callback do nothing, so
            // setting false does not loop back here.
            if (IsOpenPopup)
                IsOpenPopup = false;
        }

        public virtual void OpeningPopup(object sender)
        {
        }

        public virtual void PopupClosed()
        {
        }

        private void Closingpopup(object d, EventArgs e)
        {
            ClosingPopup();
        }

        private void OnWindowMouseDown(object d, MouseButtonEventArgs e)
        {
            // Bounds use DesiredSize rather than ActualSize; they and the point are both taken
            // relative to the window.
            Rect bounds = new Rect(this.TranslatePoint(new Point(0, 0), Window.GetWindow(this)), this.DesiredSize);
            // The popup closes only when the click is outside this control and did not come from
            // another ribbon control. For example, a control at (10,10) with a desired size of
            // 100x30 spans x 10–110 and y 10–40, so a click at (500,20) closes it.
            if (!bounds.Contains(e.GetPosition(Window.GetWindow(this))) && !(e.Source is RibbonBaseItemsControl))
                ClosingPopup();

            // recursion
            for (int i = 0; i < this.Items.Count; i++)
            {
                RibbonBaseItemsControl riControl = this.Items[i] as RibbonBaseItemsControl;
                if (riControl != null) riControl.OnWindowMouseDown(d, e);
            }
        }

#region Callbacks
        /// <summary>
        /// Routes the new value to the opening or closing hook, so subclasses react no matter who
        /// changes the property.
        /// </summary>
        private static void IsOpenPopupPropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if ((bool)e.NewValue)
                (d as RibbonBaseItemsControl).OpeningPopup(d);
            else
                (d as RibbonBaseItemsControl).ClosingPopup();
        }
#endregion

        public virtual KeyTip GetKeyTips()
        {
            return GetKeyTips(this);
        }
        /// <summary>
        /// Searches depth-first through the visual tree and stops at the first element with a
        /// non-empty key tip. The KeyTip returned takes that element's text but targets this
        /// control, and null means that no element under d has a key tip.
        /// </summary>
        private KeyTip GetKeyTips(DependencyObject d)
        {
            string keytip = Ribbon.GetKeyTip(d);
            if (!string.IsNullOrEmpty(keytip))
                return new KeyTip(keytip, this);
            else//: Tim trong Visual Tree
            {
                for (int i = 0; i < System.Windows.Media.VisualTreeHelper.GetChildrenCount(d); i++)
                {
                    KeyTip found = GetKeyTips(System.Windows.Media.VisualTreeHelper.GetChild(d, i));
                    if (found != null)
                        return found;
                }

                return null;
            }
        }
    }
}
