/*
 * Implements a ribbon quick access toolbar whose template menu lets the user show or hide each
 * toolbar item, move the toolbar and minimize the ribbon. When the template is applied, one
 * checkable entry per item is inserted into the PART_MenuItemsHost menu, followed by a location
 * entry and a minimize entry. Clicking an item entry toggles that item's visibility and hides the
 * whole items layout once none are visible. The location and minimize entries flip the
 * IsShowQATBelowRibbon and MinimizeRibbon dependency properties, and their headers are relabelled
 * from the four text fields. Items added later all share one context menu.
 */
#pragma warning disable 1591

using System.Windows;
using System.Windows.Controls;
using System.Collections.Specialized;

namespace VELDATIX.Ribbon
{
    [System.ComponentModel.LicenseProvider(typeof(VELDATIX.Ribbon.Common.VELDATIXLicenseProvider))]
    public class QuickAccessToolbar : RibbonBaseItemsControl
    {
        #region Contructors and Constants
        /// <summary>
        /// The template part must be a MenuItem: any other type makes the cast in OnApplyTemplate
        /// throw, and without the part no menu entries are built.
        /// </summary>
        const string PART_MenuItemsHost = "PART_MenuItemsHost";
        ContextMenu contextmenu;
        MenuItem minimizeRibbonMenu;
        /// <summary>
        /// These headers are read only when the template is applied, an entry is clicked or
        /// MinimizeRibbon changes, so new text appears on the next such event.
        /// </summary>
        string sQATBR_Text, sQATAR_Text, sMINIMIZE_RIBBON_Text, sMAXIMIZE_RIBBON_Text;
        
        static QuickAccessToolbar()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(QuickAccessToolbar), new FrameworkPropertyMetadata(typeof(QuickAccessToolbar)));
        }
        public QuickAccessToolbar()
        {
            contextmenu = new ContextMenu();
            // Created here so that the MinimizeRibbon callback has an item to relabel even before
            // the template is applied; OnApplyTemplate replaces it with the entry actually shown.
            minimizeRibbonMenu = new MenuItem();
            sQATBR_Text = "&Show QuickAccessToolbar below the Ribbon";
            sQATAR_Text = "&Show QuickAccessToolbar above the Ribbon";
            sMINIMIZE_RIBBON_Text = "&Minimize the Ribbon";
            sMAXIMIZE_RIBBON_Text = "&Maximize the Ribbon"; 
        }

        #endregion
        
        /// <summary>
        /// ON APPLY TEMPLATE
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            MenuItem itemsHost = (MenuItem)this.GetTemplateChild(PART_MenuItemsHost);
            MenuItem headerItem = null;
            Grid itemsLayoutRoot = this.GetTemplateChild("ItemsLayoutRoot") as Grid;
            if (itemsHost != null)
            {
                // The insertion index puts the item entries first, in item order, ahead of
                // anything the template already placed in the host.
                int i = 0;
                // Every item must be a HeaderedItemsControl, because the loop's cast throws for
                // anything else.
                foreach (HeaderedItemsControl item in this.Items)
                {
                    headerItem = new MenuItem();
                    headerItem.IsCheckable = true;
                    // The check mark starts out matching the item's visibility, and IsCheckable
                    // keeps it in step as the click toggles both.
                    headerItem.IsChecked = (item.Visibility == Visibility.Visible);
                    headerItem.Header = item.Header;
                    headerItem.Tag = item;
                    headerItem.Click += (o, e) =>
                    {
                        HeaderedItemsControl c = (o as MenuItem).Tag as HeaderedItemsControl;
                        c.Visibility = c.Visibility == Visibility.Visible ? Visibility.Collapsed : Visibility.Visible;
                        // An unset Width is NaN, and NaN < ActualWidth is false, so only an
                        // explicit smaller width is pinned to the rendered one: Width 40 with
                        // ActualWidth 64 becomes 64.
                        if (c.Visibility == Visibility.Visible && c.Width < c.ActualWidth )
                            c.Width = c.ActualWidth;	
                        
                        // The layout root stays visible while at least one item is visible and
                        // collapses once all items are collapsed.
                        bool isCollapsed = true;
						foreach(HeaderedItemsControl item2 in this.Items)
						{
							if (item2.Visibility == Visibility.Visible)
							{
								isCollapsed = false;
								break;
							}
						}
						if (itemsLayoutRoot != null)
							itemsLayoutRoot.Visibility = isCollapsed ? Visibility.Collapsed : Visibility.Visible;
                    };
                    itemsHost.Items.Insert(i, headerItem);
                    i++;
                }
            }

            if (itemsHost == null)
                return;

            //: Make Toolbar Below The Ribbon
            headerItem = new MenuItem();
            // The label starts as the offer to move below, which assumes the toolbar begins above
            // the ribbon.
            headerItem.Header = sQATBR_Text;
            headerItem.Click += OnLocationChanged;
            itemsHost.Items.Add(headerItem);

            //:Minimize Ribbon
            minimizeRibbonMenu = new MenuItem();
            minimizeRibbonMenu.Header = sMINIMIZE_RIBBON_Text;
            minimizeRibbonMenu.Click += OnMinimizeRibbonClicked;
            itemsHost.Items.Add(minimizeRibbonMenu);
        }

        protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            // Only added items are handled, and each one receives the same ContextMenu instance.
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                foreach (var item in e.NewItems)
                {
                    (item as Control).ContextMenu = contextmenu;
                }
            }
        }

        public bool IsShowQATBelowRibbon
        {
            get { return (bool)this.GetValue(IsShowQATBelowRibbonProperty); }
            set { this.SetValue(IsShowQATBelowRibbonProperty, value); }
        }

        public bool MinimizeRibbon
        {
            get { return (bool)this.GetValue(MinimizeRibbonProperty); }
            set { this.SetValue(MinimizeRibbonProperty, value); }
        }

        public string SQATBR_Text { get { return sQATBR_Text; } set { sQATBR_Text = value; } }
        public string SQATAR_Text { get { return sQATAR_Text; } set { sQATAR_Text = value; } }
        public string MINIMIZE_RIBBON_Text { get { return sMINIMIZE_RIBBON_Text; } set { sMINIMIZE_RIBBON_Text = value; } }
        public string MAXIMIZE_RIBBON_Text { get { return sMAXIMIZE_RIBBON_Text; } set { sMAXIMIZE_RIBBON_Text = value; } }

        public static readonly DependencyProperty IsShowQATBelowRibbonProperty =
            DependencyProperty.Register("IsShowQATBelowRibbon", typeof(bool), typeof(QuickAccessToolbar));

        public static readonly DependencyProperty MinimizeRibbonProperty =
            DependencyProperty.Register("MinimizeRibbon", typeof(bool), typeof(QuickAccessToolbar), new PropertyMetadata(new PropertyChangedCallback(MinimizeRibbonPropertyChangedCallback)));

        /// <summary>
        /// Relabels whichever minimize entry is current: while the ribbon is minimized it offers
        /// maximize, otherwise it offers minimize.
        /// </summary>
        public static void MinimizeRibbonPropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as QuickAccessToolbar).minimizeRibbonMenu.Header = (d as QuickAccessToolbar).MinimizeRibbon ? (d as QuickAccessToolbar).MAXIMIZE_RIBBON_Text : (d as QuickAccessToolbar).MINIMIZE_RIBBON_Text;
        }

        
        /// <summary>
        /// Builds one child KeyTip per item whose lookup finds a target, and returns null rather
        /// than an empty KeyTip when no item has one.
        /// </summary>
        public override KeyTip GetKeyTips()
        {
            KeyTip keytips = new KeyTip();

            KeyTip kt;
            foreach (var item in this.Items)
            {
                kt = new KeyTip();
                KeyTipsController.GetKeyTips(item as DependencyObject, kt);
                if (kt.DependencyObject != null)
                    keytips.Items.Add(kt);
            }

            if (keytips.Items.Count == 0)
                return null;
            return keytips;
        }
        /// <summary>
        /// Flips IsShowQATBelowRibbon inside the expression, then labels the entry with the
        /// opposite move: after moving below it offers "above", and after moving above it offers
        /// "below".
        /// </summary>
        private void OnLocationChanged(object d, RoutedEventArgs e)
        {
            (d as MenuItem).Header = !(IsShowQATBelowRibbon = !IsShowQATBelowRibbon) ? sQATBR_Text : sQATAR_Text;
        }

        void OnMinimizeRibbonClicked(object d, RoutedEventArgs e)
        {
            // Setting the property fires MinimizeRibbonPropertyChangedCallback, which relabels the
            // menu entry.
            MinimizeRibbon = !MinimizeRibbon;
        }
    }
}
