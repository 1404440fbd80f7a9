/*
 * A ribbon application menu: an items control with two more element collections for recent and
 * application entries, plus an image. The checked state of a template toggle button serves as the
 * menu's open or closed switch. OnApplyTemplate finds that toggle and the recent-items host, and
 * hooks the owning window so that any mouse press there unchecks the toggle. When a child popup
 * opens, it is sized and moved to lie over the recent-items host. GetKeyTips builds a key-tip tree
 * whose action checks the toggle. The template must be applied before the popup methods or the
 * mouse handler run, because they read the parts directly.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using VELDATIX.Ribbon.Common;


namespace VELDATIX.Ribbon
{
    /// <summary>
    /// Items holds the regular menu entries. MruItems and ApplicationItems are separate collections
    /// that the template can bind elsewhere.
    /// </summary>
    [LicenseProvider(typeof(VELDATIXLicenseProvider))]
    public class ApplicationMenu : RibbonBaseItemsControl
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        static ApplicationMenu()
        {
            // The default value in this metadata is one collection instance shared by every
            // ApplicationMenu. The constructor gives each menu its own collection, so entries
            // added to one menu do not show up in another.
            MruItemsProperty = DependencyProperty.Register("MruItems",
                typeof(ObservableCollection<FrameworkElement>),
                typeof(ApplicationMenu),
                new PropertyMetadata(new ObservableCollection<FrameworkElement>()));
            ApplicationItemsProperty = DependencyProperty.Register("ApplicationItems",
                typeof(ObservableCollection<FrameworkElement>),
                typeof(ApplicationMenu),
                new PropertyMetadata(new ObservableCollection<FrameworkElement>()));
            ImageSourceProperty = DependencyProperty.Register("ImageSource",
                typeof(ImageSource), typeof(ApplicationMenu));

            // Makes the theme style keyed by this type apply, and that style supplies the template
            // holding the PART_ elements.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ApplicationMenu), new FrameworkPropertyMetadata(typeof(ApplicationMenu)));


        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public ApplicationMenu()
        {
            // Both parts stay null until OnApplyTemplate finds them in the template.
            this.mainButtonToggleButton = null;
            this.mruItemsHost = null;
            SetValue(MruItemsProperty, new ObservableCollection<FrameworkElement>());
            SetValue(ApplicationItemsProperty, new ObservableCollection<FrameworkElement>());
        }




        /// <summary>
        /// These names must match the x:Name of the elements in the control template.
        /// </summary>
        private const string PART_MainButton = "PART_MainButton";
        private const string PART_MruItemsHost = "PART_MruItemsHost";
        private ToggleButton mainButtonToggleButton;
        private ItemsControl mruItemsHost;
        public static readonly DependencyProperty MruItemsProperty;
        public static readonly DependencyProperty ApplicationItemsProperty;
        public static readonly DependencyProperty ImageSourceProperty;


        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // A missing part yields null. A part of another type makes the cast throw.
            mainButtonToggleButton = (ToggleButton)GetTemplateChild(PART_MainButton);
            // GetWindow returns null while the control is not yet inside a window, and then
            // neither window hook is installed.
            Window win = Window.GetWindow(this);
            if (win != null)
            {
                // A mouse press anywhere in the window unchecks the toggle, which closes the menu
                // on outside clicks. Each call to OnApplyTemplate adds one more handler.
                Mouse.AddMouseDownHandler(win, new MouseButtonEventHandler(this.MouseButtonDownEventHandler));

                if ((win != null) && (mainButtonToggleButton != null))
                {
                    // Double-clicking the main button closes the whole window.
                    mainButtonToggleButton.MouseDoubleClick += delegate(object d, MouseButtonEventArgs e)
                    {
                        win.Close();
                    };
                }
            }
            mruItemsHost = (ItemsControl)GetTemplateChild(PART_MruItemsHost);
            // Only RibbonButtons present when the template is applied get the flag. Items added
            // later keep their own setting.
            foreach (object obj in this.Items)
            {
                if (obj is RibbonButton)
                    (obj as RibbonButton).ShowImageBaccgroundOnPopup = false;
            }

        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void OpeningPopup(object sender)
        {
            // The sender is the child whose popup is opening. Senders that are not
            // RibbonBaseItemsControl get no placement.
            RibbonBaseItemsControl ibic = sender as RibbonBaseItemsControl;
            if (ibic != null)
            {
                // The popup takes the host's size, with 5 extra pixels of width.
                ibic.Popup.Width = mruItemsHost.ActualWidth + 5;
                ibic.Popup.Height = mruItemsHost.ActualHeight;
                // The offset moves the popup from the child's position to the host's position. For
                // example, a child at Y=40 and a host at Y=10, both measured in this menu, give
                // -40+10 = -30, which lifts the popup 30 pixels so its top lines up with the host.
                ibic.Popup.VerticalOffset = -ibic.TranslatePoint(new Point(), this).Y +mruItemsHost.TranslatePoint(new Point(),this).Y;
            }

        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void ClosingPopup()
        {
            base.ClosingPopup();
            // Unchecking the toggle after the popup closes also closes the menu itself.
            this.mainButtonToggleButton.IsChecked = false;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void MouseButtonDownEventHandler(object sender, MouseButtonEventArgs e)
        {

            this.mainButtonToggleButton.IsChecked = false;
        }

        public ObservableCollection<FrameworkElement> MruItems
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (ObservableCollection<FrameworkElement>)GetValue(MruItemsProperty);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                SetValue(MruItemsProperty, value);
            }
        }

        public ObservableCollection<FrameworkElement> ApplicationItems
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return
            (ObservableCollection<FrameworkElement>)GetValue(ApplicationItemsProperty);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                SetValue(ApplicationItemsProperty, value);
            }
        }


        public ImageSource ImageSource
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (ImageSource)GetValue(ImageSourceProperty);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                SetValue(ImageSourceProperty, value);
            }
        }


        /// <summary>
        /// KeyTipsController fills the KeyTip, and a null DependencyObject means the element has no
        /// key tip. The menu then returns null and none of its children are collected.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override KeyTip GetKeyTips()
        {
            KeyTip frameworkkeyTip = new KeyTip();
            KeyTipsController.GetKeyTips(this, frameworkkeyTip);

            if (frameworkkeyTip.DependencyObject != null)
            {

                frameworkkeyTip.Action = delegate()
                {
                    // The check is queued on the dispatcher rather than run inline, so the toggle
                    // changes after the current key handling returns.
                    this.Dispatcher.BeginInvoke(new System.Threading.ThreadStart(delegate()
                    {
                        if (mainButtonToggleButton != null)
                            mainButtonToggleButton.IsChecked = true;
                    }), new object[0]);
                };

                // Children are gathered from Items, then ApplicationItems, then MruItems. Elements
                // with no key tip of their own are left out.
                foreach (object obj in this.Items)
                {
                    KeyTip keyTip = new KeyTip();
                    KeyTipsController.GetKeyTips(obj as DependencyObject, keyTip);
                    if (keyTip.DependencyObject != null)
                        frameworkkeyTip.Items.Add(keyTip);
                }
                foreach (FrameworkElement obj in this.ApplicationItems)
                {
                    KeyTip keyTip = new KeyTip();
                    KeyTipsController.GetKeyTips(obj as DependencyObject, keyTip);
                    if (keyTip.DependencyObject != null)
                        frameworkkeyTip.Items.Add(keyTip);
                }
                foreach (FrameworkElement obj in this.MruItems)
                {
                    KeyTip keyTip = new KeyTip();
                    KeyTipsController.GetKeyTips(obj as DependencyObject, keyTip);
                    if (keyTip.DependencyObject != null)
                        frameworkkeyTip.Items.Add(keyTip);
                }
                return frameworkkeyTip;
            }
            return null;
        }
    }
}
