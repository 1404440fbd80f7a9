/*
 * Hosts ribbon tabs inside the template's PART_TabControl. RibbonTab items added to the ribbon are
 * moved out of its own Items into that tab control, where selection is tracked. When
 * MinimizeRibbon is true, no tab is normally selected, and clicking a tab opens the popup with the
 * remembered SelectedTabIndex. PopupClosed and MinimizeRibbonChanged clear or restore that
 * selection. Resize places each context group header over the union of its linked tabs, and runs
 * again after arrange, item changes and Quick Access Toolbar resizes. GetKeyTips and PopupClosed
 * use _TabControl directly, so they expect the template to have been applied.
 */
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using VELDATIX.Ribbon.Common;
using VELDATIX.Shared;
using VELDATIX.Shared.ColorSchemes;

namespace VELDATIX.Ribbon
{
    /// <summary>
    /// Names VELDATIXLicenseProvider as the provider that license checks for this type go through.
    /// </summary>
    [LicenseProvider(typeof(VELDATIXLicenseProvider))]
    public class Ribbon : RibbonBaseItemsControl
    {
        /// <summary>
        /// Set from PART_TabControl in OnApplyTemplate and null before that; the RibbonTab items
        /// live in its Items, not in the ribbon's own Items.
        /// </summary>
        private TabControl _TabControl;
        /// <summary>
        /// Last selected index other than -1, kept so a minimized ribbon can reopen the same tab;
        /// -1 until a tab has been selected.
        /// </summary>
        private int SelectedTabIndex = -1;
        private Helper _Helper;

        /// <summary>
        /// Defaults to true; when false, double-clicking a tab does not toggle MinimizeRibbon.
        /// </summary>
        public bool CanMinimizeRibbonByDoubleClick
        {
            get { return (bool)GetValue(CanMinimizeRibbonByDoubleClickProperty); }
            set { SetValue(CanMinimizeRibbonByDoubleClickProperty, value); }
        }

        public QuickAccessToolbar QuickAccessToolbar
        {
            get { return (QuickAccessToolbar)GetValue(QuickAccessToolbarProperty); }
            set { SetValue(QuickAccessToolbarProperty, value); }
        }

        public ApplicationMenu ApplicationMenu
        {
            get { return (ApplicationMenu)GetValue(ApplicationMenuProperty); }
            set { SetValue(ApplicationMenuProperty, value); }
        }

        public ObservableCollection<ContextGroup> ContextGroups
        {
            get { return (ObservableCollection<ContextGroup>)GetValue(ContextGroupsProperty); }
            set { SetValue(ContextGroupsProperty, value); }
        }

        /// <summary>
        /// While true, tab content is only shown through the popup; each change runs
        /// MinimizeRibbonChanged.
        /// </summary>
        public bool MinimizeRibbon
        {
            get { return (bool)GetValue(MinimizeRibbonProperty); }
            set { SetValue(MinimizeRibbonProperty, value); }
        }

        public static readonly DependencyProperty QuickAccessToolbarProperty =
            DependencyProperty.Register("QuickAccessToolbar", typeof(QuickAccessToolbar), typeof(Ribbon));

        public static readonly DependencyProperty ApplicationMenuProperty =
            DependencyProperty.Register("ApplicationMenu", typeof(ApplicationMenu), typeof(Ribbon));

        /// <summary>
        /// The callback fires only when the whole collection is replaced, not when groups are added
        /// to it, so adding a group does not trigger Resize by itself.
        /// </summary>
        public static readonly DependencyProperty ContextGroupsProperty =
            DependencyProperty.Register("ContextGroups", typeof(ObservableCollection<ContextGroup>), typeof(Ribbon),
            new PropertyMetadata(new ObservableCollection<ContextGroup>(), ContextGroupChanged));

        public static readonly DependencyProperty MinimizeRibbonProperty =
            DependencyProperty.Register("MinimizeRibbon", typeof(bool), typeof(Ribbon), new System.Windows.PropertyMetadata(MinimizeRibbonChanged));

        public static readonly DependencyProperty CanMinimizeRibbonByDoubleClickProperty =
            DependencyProperty.Register("CanMinimizeRibbonByDoubleClick", typeof(bool), typeof(Ribbon), new System.Windows.PropertyMetadata(true));

        /// <summary>
        /// Attached key-tip text, read per tab in GetKeyTips; it defaults to an empty string.
        /// </summary>
        public static readonly DependencyProperty KeyTipProperty =
            DependencyProperty.RegisterAttached("KeyTip", typeof(string), typeof(Ribbon), new FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.AffectsRender));

        /// <summary>
        /// Attached offsets defaulting to 0; this class only stores them, through the static
        /// accessors below.
        /// </summary>
        public static readonly DependencyProperty VerticalKeyTipOffsetProperty =
            DependencyProperty.RegisterAttached("VerticalKeyTipOffset", typeof(double), typeof(Ribbon),
                                                new FrameworkPropertyMetadata((double)0, FrameworkPropertyMetadataOptions.AffectsRender));

        public static readonly DependencyProperty HorizontalKeyTipOffsetProperty =
            DependencyProperty.RegisterAttached("HorizontalKeyTipOffset", typeof(double), typeof(Ribbon),
                                                new FrameworkPropertyMetadata((double)0, FrameworkPropertyMetadataOptions.AffectsRender));

        static Ribbon()
        {
            // Sets the shared ColorScheme.Scheme to Blue when the Ribbon type is first used,
            // before any instance exists.
            VELDATIX.Shared.ColorSchemes.ColorScheme.Scheme = Scheme.Blue;
            // Makes the theme style keyed by the Ribbon type apply to this control.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Ribbon), new FrameworkPropertyMetadata(typeof(Ribbon)));
        }

        public Ribbon()
        {
            _TabControl = null;
            SelectedTabIndex = -1;
            _Helper = new Helper();
            // Gives each ribbon its own collection, because the metadata default is one instance
            // shared by every ribbon.
            SetValue(ContextGroupsProperty, new ObservableCollection<ContextGroup>());

            Loaded += (d, e) => _Helper.Validate(this);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // The negative top margin pulls the ribbon 30 units up into the area above it; the
            // window title is hidden further down for the same space.
            Margin = new Thickness(0, -30, 0, 0);

            // A missing part leaves _TabControl null; a part of another type makes the cast throw
            // InvalidCastException.
            _TabControl = (TabControl)GetTemplateChild("PART_TabControl");

            if (_TabControl != null)
            {
                _TabControl.SelectionChanged += new SelectionChangedEventHandler(SelectionChanged);

                // Removing an item shifts the later items down, so i-- makes the loop look at the
                // same index again. For example, with [TabA, Button, TabB]: i=0 moves TabA, then
                // i=0 sees Button, then i=1 moves TabB, and the loop stops with only [Button] left
                // in Items.
                for (int i = 0; i < Items.Count; i++)
                {
                    var tab = Items[i] as RibbonTab;
                    if (tab != null)
                    {
                        // Gives the moved tab the double-click handler that toggles minimizing.
                        tab.MouseDoubleClick += new MouseButtonEventHandler(OnMouseDoubleClick);
                        Items.Remove(tab);
                        _TabControl.Items.Add(tab);
                        i--;
                    }
                }
            }

            // Re-places the context headers whenever the toolbar's size changes, because Resize
            // offsets them by the toolbar's layout slot; the handler is only attached if the
            // toolbar is set when the template is applied.
            if (QuickAccessToolbar != null)
                QuickAccessToolbar.SizeChanged += new SizeChangedEventHandler(RibbonSizeChanged);

            SkinnedWindow window = Window.GetWindow(this) as SkinnedWindow;
            if (window != null)
                window.ShowTitle = false;
        }

        /// <summary>
        /// Only the first new item is checked. If it is a RibbonTab and the template is applied, it
        /// moves into the tab control; before that, it stays in Items until OnApplyTemplate moves
        /// it.
        /// </summary>
        protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e)
        {
            var tab = e.NewItems != null && e.NewItems.Count > 0 ? e.NewItems[0] as RibbonTab : null;

            if (tab != null && _TabControl != null)
            {
                Items.Remove(tab);
                _TabControl.Items.Add(tab);
            }

            // Runs on every change, including the removal raised by moving a tab, so the headers
            // follow the current tabs.
            Resize();
            base.OnItemsChanged(e);
        }

        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            var NewArrangeBounds = base.ArrangeOverride(arrangeBounds);

            // Runs after the base arrange so that LayoutInformation.GetLayoutSlot returns the tab
            // positions from this pass.
            Resize();
            return NewArrangeBounds;
        }

        public override void PopupClosed()
        {
            // Clears the selection to hide tab content; SelectedTabIndex keeps its value because
            // SelectionChanged ignores -1.
            _TabControl.SelectedIndex = -1;
        }

        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDown(e);

            // Applies only while minimized with the popup closed. The walk starts at the parent of
            // the clicked element and climbs the visual tree; if a TabItem is found, the popup
            // opens and the remembered tab is selected again. Setting 0 first moves the selection
            // through another index before SelectedTabIndex, so the second assignment is still a
            // change when the index already equals it, unless both are 0.
            if (MinimizeRibbon && !IsOpenPopup)
            {
                var source = e.OriginalSource as DependencyObject;
                while ((source = System.Windows.Media.VisualTreeHelper.GetParent(source)) != null)
                {
                    if (source is TabItem)
                    {
                        IsOpenPopup = true;
                        _TabControl.SelectedIndex = 0;
                        _TabControl.SelectedIndex = SelectedTabIndex;
                        break;
                    }
                }
            }
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);
        }

        /// <summary>
        /// Builds the root tip (empty text) in this order: the Quick Access Toolbar's tips, added
        /// flat; the application menu's tip, as one child; then one tip per tab-control item, using
        /// that item's attached KeyTip text. Nested tips inside tabs are not gathered here.
        /// </summary>
        public override KeyTip GetKeyTips()
        {
            var ret = new KeyTip("", this);

            KeyTip itemKeyTips = QuickAccessToolbar != null ? QuickAccessToolbar.GetKeyTips() : null;

            if (itemKeyTips != null)
                ret.Items.AddRange(itemKeyTips.Items);

            if (ApplicationMenu != null)
                ret.Items.Add(ApplicationMenu.GetKeyTips());

            foreach (var item in _TabControl.Items)
            {
                if (item is DependencyObject)
                    ret.Items.Add(new KeyTip(GetKeyTip(item as DependencyObject), item as DependencyObject));
            }
            return ret;

        }

        #region Static Members

        public static void SetKeyTip(DependencyObject element, string value)
        {
            element.SetValue(KeyTipProperty, value);
        }

        public static string GetKeyTip(DependencyObject element)
        {
            return (string)element.GetValue(KeyTipProperty);
        }

        public static void SetVerticalKeyTipOffset(DependencyObject element, double value)
        {
            element.SetValue(VerticalKeyTipOffsetProperty, value);
        }

        public static double GetVerticalKeyTipOffset(DependencyObject element)
        {
            return (double)element.GetValue(VerticalKeyTipOffsetProperty);
        }

        public static void SetHorizontalKeyTipOffset(DependencyObject element, double value)
        {
            element.SetValue(HorizontalKeyTipOffsetProperty, value);
        }

        public static double GetHorizontalKeyTipOffset(DependencyObject element)
        {
            return (double)element.GetValue(HorizontalKeyTipOffsetProperty);
        }

        #endregion

        #region Handlers

        /// <summary>
        /// When a Quick Access Toolbar is set, the toggled value is written to its MinimizeRibbon
        /// rather than to this ribbon's property.
        /// </summary>
        private void OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (CanMinimizeRibbonByDoubleClick)
            {
                if (QuickAccessToolbar != null)
                    QuickAccessToolbar.MinimizeRibbon = !MinimizeRibbon;
                else
                    MinimizeRibbon = !MinimizeRibbon;
            }
        }

        /// <summary>
        /// Deselection (-1) is ignored, so SelectedTabIndex survives PopupClosed and
        /// MinimizeRibbonChanged. While minimized, selecting a tab opens the popup.
        /// </summary>
        private void SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var ribbonTab = _TabControl.SelectedItem as RibbonTab;

            if (_TabControl.SelectedIndex != -1)
            {
                SelectedTabIndex = _TabControl.SelectedIndex;

                if (MinimizeRibbon)
                    IsOpenPopup = true;
            }
        }

        /// <summary>
        /// Does nothing before the template is applied. If the popup is open, it closes the popup
        /// and keeps the remembered tab selected. For example, unminimizing while the popup shows
        /// tab 2 leaves tab 2 selected. Otherwise, in either direction, the selection is cleared to
        /// -1.
        /// </summary>
        private static void MinimizeRibbonChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if ((d as Ribbon)._TabControl == null)
                return;

            if ((d as Ribbon).IsOpenPopup)
            {
                (d as Ribbon).IsOpenPopup = false;
                (d as Ribbon)._TabControl.SelectedIndex = (d as Ribbon).SelectedTabIndex;
            }
            else
            {
                (d as Ribbon)._TabControl.SelectedIndex = -1;
            }
        }
        private static void ContextGroupChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as Ribbon).Resize();
        }

        /// <summary>
        /// For each group, every linked tab's layout slot is shifted left by the toolbar's right
        /// edge minus 9.5. For example, with Right=120 and a tab at X=130, X becomes 19.5; with no
        /// toolbar above the ribbon, QATRect stays (0,0,0,0) and tabs shift right by 9.5. The
        /// rects, at Y 0 with the group's ActualHeight, are unioned; the first tab's rect replaces
        /// the empty start because its Width is 0. A group with no linked tabs is arranged with a
        /// zero rect. A header whose left edge falls left of the toolbar's left edge is hidden.
        /// </summary>
        private void Resize()
        {
            //Positions the context group headers over their linked tabs
            var QATRect = new Rect();
            if (QuickAccessToolbar != null
                && !QuickAccessToolbar.IsShowQATBelowRibbon)
                QATRect = LayoutInformation.GetLayoutSlot(QuickAccessToolbar);

            foreach (ContextGroup group in ContextGroups)
            {
                var ContextRect = new Rect(); //Total rect of the context group header visisble over all tabs

                foreach (RibbonTab tab in group.LinkedTabs)
                {
                    Rect TabRect = LayoutInformation.GetLayoutSlot(tab);
                    TabRect.X -= QATRect.Right - 9.5; //the tab rect gets ALMOST overdrawn by the QAT.. (space where the glass border is)
                    var TabContextRect = new Rect(TabRect.X, 0, TabRect.Width, group.ActualHeight);

                    if (ContextRect.Width == 0)
                        ContextRect = TabContextRect;
                    else
                        ContextRect.Union(TabContextRect);
                }

                //prevent the leftmost "tab" from overladning the quick access toolbar
                group.Arrange(ContextRect);
                if (ContextRect.Left < QATRect.Left)
                    group.Visibility = Visibility.Hidden;
                else
                    group.Visibility = Visibility.Visible;
            }
        }

        private void RibbonSizeChanged(object sender, SizeChangedEventArgs e) => Resize();

        #endregion Handlers

    }
}
