/*
 * Implements a ribbon gallery that shows its items in a scrollable wrap panel and, while
 * IsOpenPopup is set, regroups them by their Category value into labelled panels inside a popup.
 * Each change of IsOpenPopup runs SimpleContainer, which moves the item elements out of Items into
 * per-category WrapPanels on opening and back into Items on closing. The DirectUp and DirectDown
 * commands scroll whichever container is showing by animating its Canvas.Top by at most one
 * visible height, and a flag lets only one such animation run at a time. Dragging a Path in the
 * template resizes the popup border, and a mouse-down in the window outside the gallery closes the
 * popup.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Documents;
using System.Windows.Input;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using VELDATIX.Ribbon.Common;
using ContextMenu = System.Windows.Controls.ContextMenu;
using Control = System.Windows.Controls.Control;
using KeyEventArgs = System.Windows.Input.KeyEventArgs;
using MessageBox = System.Windows.MessageBox;
using UserControl = System.Windows.Controls.UserControl;

namespace VELDATIX.Ribbon
{
    [LicenseProvider(typeof (VELDATIXLicenseProvider))]
    public class RibbonGallery : RibbonBaseItemsControl
    {
        #region Fields
        /// <summary>
        /// Group name given to items whose Category is null; it is shown as a label like any other
        /// non-empty group name.
        /// </summary>
        private const string DEF_GROUP = "No Group";
        private const string POPUP_ITEMSHOST_NAME = "PART_PopupItemsHost";
        /// <summary>
        /// Template part name of the WrapPanel that hosts the items while the popup is closed; it
        /// is scrolled through its Canvas.Top value.
        /// </summary>
        private const string ITEMSHOST_NAME = "PART_ItemsHost";
        /// <summary>
        /// Template part name of the popup's Border, whose Width and Height the resize drag sets.
        /// </summary>
        private const string POPUP_BORDER_NAME = "PART_PopupBorder";

        #endregion

        #region Commands

        /// <summary>
        /// Scrolls the visible container up by at most one visible height; bound to GotoUp in the
        /// static constructor.
        /// </summary>
        public static RoutedCommand DirectUpCommand = new RoutedCommand("DirectUp", typeof (RibbonGallery));
        public static RoutedCommand DirectDownCommand = new RoutedCommand("DirectDown", typeof (RibbonGallery));
        /// <summary>
        /// Flips IsOpenPopup each time it executes.
        /// </summary>
        public static RoutedCommand OpenPopupCommand = new RoutedCommand("OpenPopup", typeof (RibbonGallery));

        #endregion

        #region Properities

        /// <summary>
        /// Width given to every item slot of the group WrapPanels built when the popup opens; 100
        /// by default.
        /// </summary>
        public static readonly DependencyProperty ItemWidthProperty =
            DependencyProperty.Register("ItemWidth", typeof (double), typeof (RibbonGallery),
                                        new PropertyMetadata(100.0));

        public static readonly DependencyProperty ItemHeightProperty =
            DependencyProperty.Register("ItemHeight", typeof (double), typeof (RibbonGallery),
                                        new PropertyMetadata(100.0));

        /// <summary>
        /// Every change of this value runs IsOpenPopupChangedCallback, which moves the item
        /// elements between Items and the popup's group panels.
        /// </summary>
        public static readonly DependencyProperty IsOpenPopupProperty = DependencyProperty.Register("IsOpenPopup",
                                                                                                    typeof (bool),
                                                                                                    typeof (
                                                                                                        RibbonGallery),
                                                                                                    new PropertyMetadata(
                                                                                                        false,
                                                                                                        new
                                                                                                            PropertyChangedCallback
                                                                                                            (
                                                                                                            IsOpenPopupChangedCallback)));

        /// <summary>
        /// Holds a copy of the last RibbonButton clicked inside the popup, built in
        /// ChildTemp_MouseDown.
        /// </summary>
        public static readonly DependencyProperty HoveredItemProperty = DependencyProperty.Register("HoveredItem",
                                                                                                    typeof (
                                                                                                        DependencyObject
                                                                                                        ),
                                                                                                    typeof (
                                                                                                        RibbonGallery));

        /// <summary>
        /// Read from each item element to choose its popup group; set through SetCategory, and a
        /// null value maps to DEF_GROUP.
        /// </summary>
        public static readonly DependencyProperty CategoryProperty = DependencyProperty.Register("Category",
                                                                                                 typeof (string),
                                                                                                 typeof (RibbonGallery));

        /// <summary>
        /// This default collection is one shared instance; each gallery assigns its own in the
        /// constructor.
        /// </summary>
        public static readonly DependencyProperty MenyItemsProperty =
            DependencyProperty.Register("MenyItems",
                                        typeof (ObservableCollection<UIElement>), typeof (RibbonGallery),
                                        new PropertyMetadata(new ObservableCollection<UIElement>()));

        public double ItemWidth
        {
            get { return (double) GetValue(ItemWidthProperty); }
            set { SetValue(ItemWidthProperty, value); }
        }

        public double ItemHeight
        {
            get { return (double) GetValue(ItemHeightProperty); }
            set { SetValue(ItemHeightProperty, value); }
        }

        public bool IsOpenPopup
        {
            get { return (bool) GetValue(IsOpenPopupProperty); }
            set { SetValue(IsOpenPopupProperty, value); }
        }

        public DependencyObject HoveredItem
        {
            get { return (DependencyObject) GetValue(HoveredItemProperty); }
            set { SetValue(HoveredItemProperty, value); }
        }

        public ObservableCollection<UIElement> MenyItems
        {
            get { return (ObservableCollection<UIElement>) GetValue(MenyItemsProperty); }
            set { SetValue(MenyItemsProperty, value); }
        }

        #endregion

        /// <summary>
        /// Set from the template in OnApplyTemplate and null until then, so scrolling with the
        /// popup closed needs the template applied first.
        /// </summary>
        private WrapPanel ListContainer;
        /// <summary>
        /// Fetched again each time IsOpenPopup changes, so it stays null until the popup state
        /// first changes; scrolling with the popup open relies on that having happened.
        /// </summary>
        private StackPanel GroupsContainer;
        private Border PopupBorder;

        /// <summary>
        /// False while a scroll animation runs; ToChangeTop ignores scroll requests until
        /// Animation_Completed sets it back.
        /// </summary>
        private bool CanAnimateContainer = true;
        /// <summary>
        /// True from a left press on a Path until the next mouse-up; while set, mouse moves resize
        /// PopupBorder.
        /// </summary>
        private bool ReSizeMode = false;

        #region static

        /// <summary>
        /// Static constructor
        /// </summary>
        static RibbonGallery()
        {
            // Class-level bindings apply to every instance, so the handlers are static and receive
            // the gallery as the sender.
            CommandManager.RegisterClassCommandBinding(typeof (RibbonGallery),
                                                       new CommandBinding(DirectUpCommand, OnDirectUpCommand));
            CommandManager.RegisterClassCommandBinding(typeof (RibbonGallery),
                                                       new CommandBinding(DirectDownCommand, OnDirectDownCommand));
            CommandManager.RegisterClassCommandBinding(typeof (RibbonGallery),
                                                       new CommandBinding(OpenPopupCommand, OnButtonOpenPopupCommand));

            DefaultStyleKeyProperty.OverrideMetadata(typeof (RibbonGallery),
                                                     new FrameworkPropertyMetadata(typeof (RibbonGallery)));
        }

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public RibbonGallery()
        {
            ListContainer = null;
            GroupsContainer = null;
            PopupBorder = null;
            CanAnimateContainer = true;
            ReSizeMode = false;
            // Gives this instance its own collection; without it every gallery would add to the
            // single default collection held in the property metadata.
            SetValue(MenyItemsProperty, new ObservableCollection<UIElement>());
        }

        /// <summary>
        ///   When overridden in a derived class, is invoked whenever application code or internal processes (such as a rebuilding layout pass) call <see cref="M:System.Windows.Controls.Control.ApplyTemplate"/>. In simplest terms, this means the method is called just before a UI element displays in an application. For more information, see Remarks.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // After the base template is applied, the parts are looked up and a mouse-down handler
            // is attached to the containing window, which lets clicks outside the gallery reach
            // MouseDownEventHandler.
            base.OnApplyTemplate();
            // A direct cast yields null when the template lacks the part and throws when the part
            // has another type.
            ListContainer = (WrapPanel) GetTemplateChild(ITEMSHOST_NAME);
            PopupBorder = (Border) GetTemplateChild(POPUP_BORDER_NAME);

            //Mouse Down Event
            Mouse.AddMouseDownHandler(Window.GetWindow(this), MouseDownEventHandler);
        }

        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonDown(e);

            // A press that starts on a Path begins a resize; capturing the mouse keeps move and up
            // events coming to the gallery after the pointer leaves it, and marking the event
            // handled stops further routing of the press.
            if (e.OriginalSource is Path)
            {
                CaptureMouse();
                e.Handled = true;
                ReSizeMode = true;
            }
        }

        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            base.OnPreviewMouseMove(e);

            // The diagonal resize cursor shows over a Path, and also everywhere while a resize is
            // in progress.
            if (e.OriginalSource is Path)
                Cursor = Cursors.SizeNWSE;
            else
                Cursor = Cursors.Arrow;

            if (ReSizeMode)
            {
                Cursor = Cursors.SizeNWSE;
                // Positions are relative to PopupBorder's top-left corner, so the pointer sets its
                // bottom-right corner; each size is clamped to the border's minimum, e.g. X 50
                // with MinWidth 120 gives a width of 120.
                double X = e.GetPosition(PopupBorder).X;
                double Y = e.GetPosition(PopupBorder).Y;
                PopupBorder.Width = X >= PopupBorder.MinWidth ? X : PopupBorder.MinWidth;
                PopupBorder.Height = Y >= PopupBorder.MinHeight ? Y : PopupBorder.MinHeight;
            }
        }

        protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseUp(e);
            // Ends any resize on every mouse-up and leaves the event unhandled so it keeps
            // routing.
            e.Handled = false;
            ReSizeMode = false;
            ReleaseMouseCapture();
        }

        public void MouseDownEventHandler(object sender, MouseEventArgs e)
        {
            // The rectangle starts at the gallery's own origin with its rendered size, so the test
            // is done in the gallery's coordinates; any window mouse-down outside it closes the
            // popup.
            var uiRect = new Rect(RenderSize);

            if (!uiRect.Contains(e.GetPosition(this)))
                IsOpenPopup = false;
        }

        /// <summary>
        /// The cast relies on the class binding registered for RibbonGallery, which makes the
        /// gallery the sender.
        /// </summary>
        private static void OnButtonOpenPopupCommand(object d, ExecutedRoutedEventArgs e)
        {
            (d as RibbonGallery).IsOpenPopup = !(d as RibbonGallery).IsOpenPopup;
        }

        private static void OnDirectDownCommand(object d, ExecutedRoutedEventArgs e)
        {
            (d as RibbonGallery).GotoDown();
        }

        private static void OnDirectUpCommand(object d, ExecutedRoutedEventArgs e)
        {
            (d as RibbonGallery).GotoUp();
        }

        private void GotoUp()
        {
            // Scrolls up by one visible height, or by the remainder when less content lies above.
            // With Canvas.Top -200 and height 100, top is -100 and the move is 100. With -50, top
            // is 50 and the move is 50.
            double top = (double) ListContainer.GetValue(Canvas.TopProperty) + ActualHeight;
            double newValue = top < 0 ? ActualHeight : ActualHeight - top;
            // A move of zero or less means the content is already at its top, so no animation
            // starts; e.g. Canvas.Top 0 makes top equal the height and the move 0.
            bool test = newValue > 0;

            // With the popup open the same calculation runs on GroupsContainer, using its parent's
            // height as the visible height.
            if (IsOpenPopup)
            {
                top = (double) GroupsContainer.GetValue(Canvas.TopProperty) +
                      ((FrameworkElement) GroupsContainer.Parent).ActualHeight;
                newValue = top < 0
                               ? ((FrameworkElement) GroupsContainer.Parent).ActualHeight
                               : ((FrameworkElement) GroupsContainer.Parent).ActualHeight - top;
                test = newValue > 0;
            }

            ToChangeTop(newValue, test);
        }

        private void GotoDown()
        {
            // top is the content offset of the viewport's bottom edge; with Canvas.Top -100,
            // height 100 and content height 350, top is 200 and 150 lies below, so the move is a
            // full 100.
            double top = Math.Abs((double) ListContainer.GetValue(Canvas.TopProperty)) + ActualHeight;
            // Scrolls only by the rest of the content when less than one visible height remains:
            // at Canvas.Top -200 top is 300, 50 remains and the move is 50; at -250 top equals the
            // content height and test stops further scrolling.
            double newValue = Math.Abs(top - ListContainer.ActualHeight) < ActualHeight
                                  ? Math.Abs(top - ListContainer.ActualHeight)
                                  : ActualHeight;
            bool test = top < ListContainer.ActualHeight;

            if (IsOpenPopup)
            {
                top = Math.Abs((double) GroupsContainer.GetValue(Canvas.TopProperty)) +
                      ((FrameworkElement) GroupsContainer.Parent).ActualHeight;
                newValue = Math.Abs(top - GroupsContainer.ActualHeight) < ((FrameworkElement) GroupsContainer.Parent).ActualHeight
                               ? Math.Abs(top - GroupsContainer.ActualHeight)
                               : ((FrameworkElement) GroupsContainer.Parent).ActualHeight;
                test = top < GroupsContainer.ActualHeight;
            }

            // The move is negated because showing lower content means lowering Canvas.Top.
            ToChangeTop(-newValue, test);
        }

        private void SimpleContainer()
        {
            Dictionary<string, WrapPanel> groups;
            UIElement child;
            string category;
            WrapPanel wrapPanel;


            GroupsContainer = (StackPanel) GetTemplateChild("PartGroupsContainer");

            //Update the container when IsOpen is true
            if (IsOpenPopup)
            {
                // Clearing first drops the labels and emptied panels left from the previous
                // opening.
                GroupsContainer.Children.Clear();
                groups = new Dictionary<string, WrapPanel>();

                //Add items to groups
                while (Items.Count != 0)
                {
                    child = Items[0] as UIElement;
                    // Each element gets the click handler that records HoveredItem and closes the
                    // popup.
                    child.MouseDown += ChildTemp_MouseDown;

                    category = (string) child.GetValue(CategoryProperty);

                    if (category == null)
                        category = DEF_GROUP;

                    // The first item of a category creates its panel, sized from ItemWidth,
                    // ItemHeight and the gallery's Width.
                    if (!(groups.ContainsKey(category)))
                        groups.Add(category, new WrapPanel
                        {
                            ItemHeight = ItemHeight,
                            ItemWidth = ItemWidth,
                            MinWidth = Width,
                            HorizontalAlignment = HorizontalAlignment.Left
                        });

                    Items.Remove(child);
                    groups[category].Children.Add(child);
                }

                //Add label and wrappanel to GroupsContainer
                foreach (var key in groups.Keys)
                {
                    // An empty-string category gets its panel but no label; null categories were
                    // already mapped to DEF_GROUP and are labelled.
                    if (!String.IsNullOrEmpty(key))
                        GroupsContainer.Children.Add(CreateGroup(key));
                    GroupsContainer.Children.Add(groups[key]);
                }
            }
            else
            {
                //Move items to Default Panel 
                foreach (UIElement groupUiElement in GroupsContainer.Children)
                {
                    // On closing, only WrapPanel children are drained back into Items; labels are
                    // skipped, and the emptied panels stay until the next opening clears them.
                    wrapPanel = groupUiElement as WrapPanel;

                    if (wrapPanel != null)
                        while (wrapPanel.Children.Count != 0)
                        {
                            child = wrapPanel.Children[0];
                            wrapPanel.Children.Remove(child);
                            Items.Add(child);
                        }
                }
            }
        }

        /// <summary>
        /// Run when IsOpenPopup change, update container
        /// </summary>
        public static void IsOpenPopupChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as RibbonGallery).SimpleContainer();
        }

        private DoubleAnimation GetScrollAnimation(double newY)
        {
            DoubleAnimation animation = new DoubleAnimation();

            // By makes the move relative to the current Canvas.Top, and with the default fill
            // behaviour the end value is held, so the next GotoUp or GotoDown reads the scrolled
            // position through GetValue.
            animation.By = newY;
            animation.Duration = TimeSpan.FromSeconds(0.3);
            // Completion re-enables scrolling through Animation_Completed.
            animation.Completed += Animation_Completed;

            return animation;
        }

        private void ToChangeTop(double newY, bool test)
        {
            // Requests that arrive while an animation runs, or with test false, are dropped rather
            // than queued.
            if (CanAnimateContainer && test)
            {
                CanAnimateContainer = false;

                // Scrolls the group panels while the popup is open, otherwise the inline item
                // host.
                if (IsOpenPopup)
                    GroupsContainer.BeginAnimation(Canvas.TopProperty, GetScrollAnimation(newY));
                else
                    ListContainer.BeginAnimation(Canvas.TopProperty, GetScrollAnimation(newY));
            }
        }

        /// <summary>
        /// Create Lablel
        /// </summary>
        public Label CreateGroup(string value)
        {
            // The label takes the gallery's Foreground value at creation time, with no binding,
            // and a fixed light background.
            return new Label
                       {
                           Content = value,
                           Background = Brushes.AliceBlue,
                           Foreground = Foreground,
                           FontSize = 14
                       };
        }

        //Set and Get to Attached Properties
        public static void SetCategory(UIElement element, string value)
        {
            // Writes the Category value that SimpleContainer reads to group the element.
            element.SetValue(CategoryProperty, value);
        }

        public static string GetCategory(UIElement element)
        {
            return (string) element.GetValue(CategoryProperty);
        }


        public override KeyTip GetKeyTips()
        {
            // Pressing the gallery's own key tip toggles the popup; each MenyItems element adds a
            // child key tip only when KeyTipsController fills in its DependencyObject.
            KeyTip tmp = base.GetKeyTips();
            tmp.Action = ExecuteAction;

            foreach (UIElement menyItem in MenyItems)
            {
                KeyTip item = new KeyTip();

                KeyTipsController.GetKeyTips(menyItem, item);
                if (item.DependencyObject != null)
                    tmp.Items.Add(item);
            }
            return tmp;
        }

        #region Event handlers

        private void ChildTemp_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Only RibbonButton children are copied into HoveredItem; a new button with the same
            // image, image position and header is built because the clicked one already has a
            // parent, and any clicked child closes the popup.
            RibbonButton orginalButton = sender as RibbonButton;

            if (orginalButton != null)
            {
                RibbonButton button = new RibbonButton();
                button.ImagePosition = orginalButton.ImagePosition;
                button.Image = orginalButton.Image;
                button.Header = orginalButton.Header;
                HoveredItem = button;
            }


            IsOpenPopup = false;
        }

        private void Animation_Completed(object sender, EventArgs e)
        {
            // Lets the next scroll request through ToChangeTop.
            CanAnimateContainer = true;
        }

        private void ExecuteAction()
        {
            // BeginInvoke queues the toggle to run later on the dispatcher instead of during the
            // key tip action itself.
            Dispatcher.BeginInvoke(new System.Threading.ThreadStart(TogglePopup), new object[] { });
        }

        private void TogglePopup()
        {
            IsOpenPopup = !IsOpenPopup;
        }
        #endregion
    }
}
