using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Collections.Generic;

namespace VELDATIX.Ribbon
{
    /// <summary>
    /// Class that holds the key tip information.
    /// </summary>
    public class KeyTip
    {
        private Popup mPopup = new Popup();
        private ContentControl mContent = new ContentControl();
        private Grid mGrid = new Grid();
        
        /// <summary>
        /// Initializes a new instance of the <see cref="KeyTip"/> class.
        /// </summary>
        public KeyTip()
        {
            Items = new List<KeyTip>();

            mContent.Margin = new Thickness(3);

            mPopup.AllowsTransparency = true;
            mPopup.Focusable = false;
            // With StaysOpen false, the popup closes on outside clicks even without Hide being
            // called.
            mPopup.StaysOpen = false;
            mPopup.Closed += new EventHandler(mPopup_Closed);
            mPopup.PopupAnimation = PopupAnimation.Fade;
            mPopup.Child = new Border()
            {
                Background = Brushes.White,
                BorderThickness = new Thickness(1),
                BorderBrush = Brushes.Blue,
                CornerRadius = new CornerRadius(3),
                Child = mContent
            };
        }

        void mPopup_Closed(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="KeyTip"/> class.
        /// </summary>
        /// <param name="key">A string representing the key.</param>
        /// <param name="dObj">The dependency object.</param>
        public KeyTip(string key, DependencyObject dObj)    // argument constructor
            : this()
        {
            Key = key;
            DependencyObject = dObj;
            // Offsets are read once here; the parameterless constructor leaves them at zero.
            mPopup.VerticalOffset = Ribbon.GetVerticalKeyTipOffset(dObj);
            mPopup.HorizontalOffset = Ribbon.GetHorizontalKeyTipOffset(dObj);
        }

        /// <summary>
        /// Gets or sets the items associated with this key tip.
        /// </summary>
        /// <value>The items.</value>
        public List<KeyTip> Items { get; set; }

        /// <summary>
        /// Gets or sets the key associated with this key tip.
        /// </summary>
        /// <value>A string representing the key.</value>
        public string Key { get; set; }

        /// <summary>
        /// Gets or sets the dependency object associated with this key tip.
        /// </summary>
        /// <value>The dependency object.</value>
        public DependencyObject DependencyObject{ get; set; }
        
        /// <summary>
        /// Gets or sets the action.
        /// </summary>
        /// <value>The action.</value>
        public System.Action Action { get; set; }

        /// <summary>
        /// Shows the key tip.
        /// </summary>
        public void Show()
        {
            if (DependencyObject != null)
            {
                mPopup.SetValue(Popup.PlacementTargetProperty, DependencyObject);
                mContent.Content = Key;
                // An empty key keeps the popup closed even though the content and target are set.
                mPopup.IsOpen = !string.IsNullOrEmpty(Key);
            }
        }

        /// <summary>
        /// Hides the key tip.
        /// </summary>
        public void Hide()
        {
            mPopup.IsOpen = false;
        }

        /// <summary>
        /// Shows all key tips.
        /// </summary>
        public void ShowSubTips()
        {
            foreach (KeyTip keyTips in Items)
                if (keyTips != null)
                    keyTips.Show();
        }

        /// <summary>
        /// Hides all key tips.
        /// </summary>
        public void HideSubTips()
        {
            foreach (KeyTip keyTips in Items)
                if (keyTips != null)
                    keyTips.Hide();
        }

        /// <summary>
        /// Executes the associated action asynchronously.
        /// </summary>
        public void RunAction()
        {
            // BeginInvoke runs the action on a thread-pool thread, not the UI thread, so the
            // action must marshal any UI work itself.
            Action.BeginInvoke(null, null);
        }

        /// <summary>
        /// Disposes this instance.
        /// </summary>
        public void Dispose()
        {
            this.Key = string.Empty;
            this.DependencyObject = null;
            mPopup.IsOpen = false;
            // After Dispose, the popup is gone and Show or Hide on this instance would fail on the
            // null popup.
            mPopup=null;
            // Disposal is recursive, so the whole subtree is cleared along with this node.
            foreach (KeyTip keyTips in Items)
                if (keyTips != null)
                    keyTips.Dispose();
            Items.Clear();
        }
    }
}
