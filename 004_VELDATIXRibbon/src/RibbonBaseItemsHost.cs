/*
 * Base for ribbon item hosts: it pushes ItemsHorizontalAlignment and ItemsVerticalAlignment onto
 * each item, or onto its generated container, whenever either value changes or the items change.
 * Orientation is only stored for templates and subclasses.
 */
using System.Windows;
using System.Windows.Controls;

using VELDATIX.Ribbon.Common;

namespace VELDATIX.Ribbon
{
    public abstract class RibbonBaseItemsHost : RibbonBaseItemsControl
    {
        public static readonly DependencyProperty OrientationProperty =
            DependencyProperty.Register("Orientation", typeof(Orientation), typeof(RibbonBaseItemsHost));

        /// <summary>
        /// Defaults are Left and Stretch; changing either one re-applies both values to all items
        /// through OnAligmentsChanged.
        /// </summary>
        public static readonly DependencyProperty ItemsHorizontalAlignmentProperty =
            DependencyProperty.Register("ItemsHorizontalAlignment", typeof(HorizontalAlignment), typeof(RibbonBaseItemsHost), new PropertyMetadata(HorizontalAlignment.Left, OnAligmentsChanged));
        public static readonly DependencyProperty ItemsVerticalAlignmentProperty =
            DependencyProperty.Register("ItemsVerticalAlignment", typeof(VerticalAlignment), typeof(RibbonBaseItemsHost), new PropertyMetadata(VerticalAlignment.Stretch, OnAligmentsChanged));

        protected void OnAligmentsChanged()
        {
            // Items that are not DependencyObjects are reached through their generated containers;
            // items without a container yet are skipped.
            foreach (object entry in Items)
            {
                DependencyObject item = entry as DependencyObject ?? ItemContainerGenerator.ContainerFromItem(entry);
                if (item == null)
                    continue;
                // These are local values, so any alignment set directly on an item is overwritten
                // each time this runs.
                item.SetValue(FrameworkElement.HorizontalAlignmentProperty, ItemsHorizontalAlignment);
                item.SetValue(FrameworkElement.VerticalAlignmentProperty, ItemsVerticalAlignment);
            }
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            // Re-applies to all items, not just the new ones; the base call comes first so the
            // item collection is current.
            base.OnItemsChanged(e);
            OnAligmentsChanged();
        }

        private static void OnAligmentsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as RibbonBaseItemsHost).OnAligmentsChanged();
        }

        public Orientation Orientation
        {
            get { return (Orientation)GetValue(OrientationProperty); }
            set { SetValue(OrientationProperty, value); }
        }

        public HorizontalAlignment ItemsHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(ItemsHorizontalAlignmentProperty); }
            set { SetValue(ItemsHorizontalAlignmentProperty, value); }
        }
        public VerticalAlignment ItemsVerticalAlignment
        {
            get { return (VerticalAlignment)GetValue(ItemsVerticalAlignmentProperty); }
            set { SetValue(ItemsVerticalAlignmentProperty, value); }
        }

        protected RibbonBaseItemsHost()
        {
        }
    }
}
