using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

namespace VELDATIX.Ribbon
{
    class KeyTipsController
    {
        Ribbon RibbonControl;
        Window Window;
        KeyTip KeyTips;
        Stack<KeyTip> PrevKeyTips;
        string TipString;

        public void RegisterRibbon(Ribbon Ribbon)
        {
            RibbonControl = Ribbon;

            // Returns null if the ribbon is not yet in a window; then no key handling is attached
            // and later registration is needed.
            Window = Window.GetWindow(Ribbon);
            if (Window != null)
            {
                Window.KeyDown += new KeyEventHandler(Window_KeyDown);
                Window.MouseDown += new MouseButtonEventHandler(Window_MouseDown);
            }
        }

        /// <summary>
        /// Hides the active tips if mouse is clicked.
        /// </summary>
        /// <param name="Window">The window object.</param>
        /// <param name="Args">The arguments.</param>
        void Window_MouseDown(object Window, MouseButtonEventArgs Args)
        {
            if (KeyTips != null)
            {
                KeyTips.Hide();
                KeyTips.HideSubTips();

                PrevKeyTips.Clear();

                KeyTips = null;
            }
        }

        /// <summary>
        /// Handles a key press: shows, navigates back or selects the key tips.
        /// </summary>
        /// <param name="Window">The window object.</param>
        /// <param name="Args">The arguments.</param>
        void Window_KeyDown(object Window, KeyEventArgs Args)
        {
            // Alt arrives as a SystemKey, not as Key, so it is checked separately from the other
            // keys.
            if (Args.SystemKey == Key.LeftAlt || Args.SystemKey == Key.RightAlt || Args.SystemKey == Key.F10)
            {
                AltPressed();
            }
            else if (Args.Key == Key.Escape)
            {
                // Escape goes back one level; with an empty stack, tips are dropped and the next
                // letters are ignored until Alt is pressed again.
                if (KeyTips != null)
                    KeyTips.HideSubTips();

                if (PrevKeyTips.Count > 0)
                {
                    KeyTips = PrevKeyTips.Pop();
                    KeyTips.ShowSubTips();
                }
                else
                    KeyTips = null;
            }
            else
            {
                // Digit keys are named D0 to D9, so stripping 'D' leaves the digit. For example,
                // D5 becomes "5".
                if (Args.Key >= Key.D0 && Args.Key <= Key.D9)
                    TipString += Args.Key.ToString().Replace('D', ' ').Trim();
                else
                    TipString += Args.Key.ToString().ToUpper();

                // Typed keys build up a multi-character tip. The buffer resets once a tip
                // completes or nothing matches.
                if (!FindKey(TipString))
                    TipString = string.Empty;
            }
        }

        /// <summary>
        /// Alt pressed.
        /// </summary>
        private void AltPressed()
        {
            if (KeyTips != null)
                KeyTips.Dispose();
            KeyTips = null;

            // The tip tree is rebuilt on every Alt press so it reflects the current visual tree.
            KeyTips = RibbonControl.GetKeyTips();
            KeyTips.ShowSubTips();

            PrevKeyTips.Clear();
        }

        /// <summary>
        /// Finds the tip with specified key.
        /// </summary>
        /// <param name="keyStr">The key string.</param>
        /// <returns>Whether the key string is part of a tip key, so that further keys are awaited.</returns>
        private bool FindKey(string keyStr)
        {
            bool retValue = false;
            if (KeyTips == null)
                return retValue;

            // All tips are hidden first; only those whose key still contains the typed text are
            // shown again below.
            KeyTips.HideSubTips();
            KeyTips.Hide();

            foreach (KeyTip tip in KeyTips.Items)
            {
                if (tip != null)
                {
                    if (tip.Key.Equals(keyStr))    // final result
                    {
                        // The current level is saved so Escape can return to it.
                        PrevKeyTips.Push(KeyTips);

                        KeyTips = tip;

                        // Controls that implement IKeyNavigate supply their own child tips in
                        // place of the ones collected from the tree.
                        if (KeyTips.DependencyObject is IKeyNavigate)
                        {
                            KeyTips = (KeyTips.DependencyObject as IKeyNavigate).GetKeyTips();
                        }

                        if (KeyTips.Action != null)
                            KeyTips.RunAction();

                        KeyTips.ShowSubTips();

                        retValue = false;   // reset the key string
                        break;
                    }
                    else if (tip.Key.Contains(keyStr))     // intermidiate result
                    {
                        tip.Show();
                        retValue = true;    // wait for further keys
                    }
                }
            }
            return retValue;
        }

        /// <summary>
        /// Recourcively gets all tips.
        /// </summary>
        /// <param name="d">The object holding the tips.</param>
        /// <param name="keyTips">The key tips.</param>
        public static void GetKeyTips(DependencyObject d, KeyTip keyTips)
        {
            // set key and dependency object
            string key = Ribbon.GetKeyTip(d);
            // Only objects that carry a key tip become a node; children without one are flattened
            // into the parent's items.
            if (!string.IsNullOrEmpty(key))
            {
                keyTips.Key = key;
                keyTips.DependencyObject = d;
            }
            // add items (if any)
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(d); i++)
            {
                KeyTip element = new KeyTip();
                key = Ribbon.GetKeyTip(VisualTreeHelper.GetChild(d, i));
                if (!string.IsNullOrEmpty(key))
                {
                    GetKeyTips(VisualTreeHelper.GetChild(d, i), element);
                    // A child node is added only if the recursion set its DependencyObject, which
                    // requires a non-empty key.
                    if (element.DependencyObject != null)
                    {
                        if (element.DependencyObject is IKeyNavigate)
                            element = (element.DependencyObject as IKeyNavigate).GetKeyTips();
                        keyTips.Items.Add(element);
                    }
                }
                else
                    GetKeyTips(VisualTreeHelper.GetChild(d, i), keyTips);
            }
        }

        public KeyTipsController()
        {
            PrevKeyTips = new Stack<KeyTip>();
        }
    }
}
