/*
 * An attached property that makes a Popup close on input. Once ClosesOnInput becomes true on a
 * Popup, a mouse-up inside the popup or a key-up anywhere under its topmost visual ancestor sets
 * IsOpen to false. The key-up hook lives in a Link object per popup, held in a static dictionary
 * keyed by popup. Loaded recreates a missing Link, and Unloaded unhooks and removes it, so the
 * ancestor subscription lasts only while the popup is in the tree. Setting the property back to
 * false removes the handlers and runs the unload path once.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Runtime.CompilerServices;

namespace VELDATIX.Ribbon
{
    public class PopupBehavior
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        static PopupBehavior()
        {
            UpdatedPopupLinks = new Dictionary<Popup, PopupBehavior.Link>();

            // The default is false, so handlers are attached only after an explicit change to
            // true.
            ClosesOnInputProperty = DependencyProperty.RegisterAttached("ClosesOnInput", typeof(bool), typeof(PopupBehavior), new UIPropertyMetadata(false, OnClosesOnInputPropertyChanged));
        }

        #region "Static Props and Methods"

        public static readonly DependencyProperty ClosesOnInputProperty;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool GetClosesOnInput(DependencyObject obj)
        {
            return (bool)obj.GetValue(ClosesOnInputProperty);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetClosesOnInput(DependencyObject obj, bool value)
        {
            obj.SetValue(ClosesOnInputProperty, value);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void OnClosesOnInputPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // On anything other than a Popup, the property is stored but has no effect.
            if (!(d is Popup))
                return;

            Popup popup = (Popup)d;
            bool newValue = (bool)e.NewValue;
            bool oldValue = (bool)e.OldValue;

            // Only the false-to-true and true-to-false transitions do work.
            if (newValue && !oldValue)
            {
                // hook up
                popup.PreviewMouseUp += new System.Windows.Input.MouseButtonEventHandler(popup_MouseUp);
                popup.Loaded += new RoutedEventHandler(popup_Loaded);
                popup.Unloaded += new RoutedEventHandler(popup_Unloaded);

                // If the popup is not yet in a visual tree, the ancestor is the popup itself.
                // Loaded does not replace an existing Link, so that choice stays until an Unloaded
                // removes it.
                FrameworkElement ancestor = GetAncestor(popup);
                Link link = new Link(popup, ancestor);
                UpdatedPopupLinks[popup] = link;
            }
            else if (!newValue && oldValue)
            {
                // unhook
                popup.PreviewMouseUp -= new System.Windows.Input.MouseButtonEventHandler(popup_MouseUp);
                popup.Loaded -= new RoutedEventHandler(popup_Loaded);
                popup.Unloaded -= new RoutedEventHandler(popup_Unloaded);
                // The unload handler ignores its event args, so passing null works and removes the
                // Link at once.
                popup_Unloaded(popup, null);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void popup_Loaded(object sender, RoutedEventArgs e)
        {
            Popup popup = (Popup)sender;
            // After an Unloaded has removed the Link, the next Loaded searches for the ancestor
            // again, now in the popup's current tree.
            if (!UpdatedPopupLinks.ContainsKey(popup))
                UpdatedPopupLinks[popup] = new Link(popup, GetAncestor(popup));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void popup_Unloaded(object sender, RoutedEventArgs e)
        {
            Popup popup = (Popup)sender;
            Link link;
            if (UpdatedPopupLinks.TryGetValue(popup, out link))
            {
                link.Unhook();
                UpdatedPopupLinks.Remove(popup);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static FrameworkElement GetAncestor(Popup d)
        {
            FrameworkElement ancestor;
            FrameworkElement parent = d;
            // Climbs visual parents while they are FrameworkElements and returns the last one
            // reached, typically the window root.
            do
            {
                ancestor = parent;
                parent = VisualTreeHelper.GetParent(ancestor) as FrameworkElement;
            } while (parent != null);
            return ancestor;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static void popup_MouseUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            Popup theSender = (Popup)sender;
            // A release of any mouse button anywhere inside the popup closes it.
            theSender.IsOpen = false;
        }
        #endregion


        private static Dictionary<Popup, PopupBehavior.Link> UpdatedPopupLinks;
        private class Link
        {
            private Popup Popup;
            private FrameworkElement link;
            
            [MethodImpl(MethodImplOptions.NoInlining)]
            internal Link(Popup popup, FrameworkElement link)
            {
                this.Popup = popup;
                this.link = link;
                // The ancestor's event keeps this Link, and with it the popup, referenced until
                // Unhook runs.
                link.PreviewKeyUp += new System.Windows.Input.KeyEventHandler(link_PreviewKeyUp);
            }

            [MethodImpl(MethodImplOptions.NoInlining)]
            internal void link_PreviewKeyUp(object sender, System.Windows.Input.KeyEventArgs e)
            {
                this.Popup.IsOpen = false;
            }

            [MethodImpl(MethodImplOptions.NoInlining)]
            internal void Unhook()
            {
                // A fresh delegate still removes the handler, because delegates compare equal by
                // target and method.
                link.PreviewKeyUp -= new System.Windows.Input.KeyEventHandler(link_PreviewKeyUp);
            }
        }
        #region Instance Properties and Methods
        /// <summary>
        /// All behavior is static, so instances carry no state.
        /// </summary>
        public PopupBehavior()
        {
        }
        #endregion
	
    }
}
