/*
 * A tab that can belong to a ContextGroup. Setting ContextGroup keeps the old and new groups'
 * LinkedTabs lists and visibility in step and copies the group's color. GetKeyTips supplies a key
 * tip that selects this tab, together with the tips found in its content.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using VELDATIX.Ribbon.Common;

namespace VELDATIX.Ribbon
{
    [LicenseProvider(typeof(VELDATIXLicenseProvider))]
    public class RibbonTab : TabItem, IKeyNavigate
    {
        public ContextGroup ContextGroup
        {
            get { return (ContextGroup)GetValue(ContextGroupProperty); }
            set { SetValue(ContextGroupProperty, value); }
        }

        public Color ContextColor
        {
            get { return (Color)GetValue(ContextColorProperty); }
            set { SetValue(ContextColorProperty, value); }
        }

        public bool HasContextGroup
        {
            get { return (bool)GetValue(HasContextGroupProperty); }
            private set { SetValue(HasContextGroupProperty, value); }
        }

        /// <summary>
        /// Changing the group affects the measure and arrange of this tab and its parent, so the
        /// tab strip lays out again.
        /// </summary>
        public static readonly DependencyProperty ContextGroupProperty =
            DependencyProperty.Register("ContextGroup", typeof(ContextGroup), typeof(RibbonTab),
            new FrameworkPropertyMetadata(null,
                FrameworkPropertyMetadataOptions.AffectsMeasure
                | FrameworkPropertyMetadataOptions.AffectsArrange
                | FrameworkPropertyMetadataOptions.AffectsParentMeasure,
                ContextGroupChanged));

        public static readonly DependencyProperty ContextColorProperty =
            DependencyProperty.Register("ContextColor", typeof(Color), typeof(RibbonTab),
                    new PropertyMetadata(Colors.Transparent));

        /// <summary>
        /// Set only through the private setter in SetContextGroup.
        /// </summary>
        public static readonly DependencyProperty HasContextGroupProperty =
            DependencyProperty.Register("HasContextGroup", typeof(bool), typeof(RibbonTab));

        static RibbonTab()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonTab), new FrameworkPropertyMetadata(typeof(RibbonTab)));
        }

        public RibbonTab()
        {
        }

        private static void ContextGroupChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as RibbonTab).SetContextGroup(e.NewValue as ContextGroup, e.OldValue as ContextGroup);
        }

        /// <summary>
        /// The new group is handled before the old one. For example, moving from A to B: B gains
        /// this tab, becomes Visible and supplies ContextColor; A loses the tab and is hidden if it
        /// is now empty. The color is only reset to Transparent when there is no new group. The
        /// color is copied once, so later changes to the group's Color are not followed.
        /// HasContextGroup is true right after the Add.
        /// </summary>
        private void SetContextGroup(ContextGroup newGroup, ContextGroup oldGroup)
        {
            if (newGroup != null)
            {
                newGroup.LinkedTabs.Add(this);
                newGroup.Visibility = Visibility.Visible;
                ContextColor = newGroup.Color;
                HasContextGroup = newGroup.LinkedTabs.Count > 0;
            }
            if (oldGroup != null)
            {
                oldGroup.LinkedTabs.Remove(this);
                if (oldGroup.LinkedTabs.Count == 0)
                    oldGroup.Visibility = Visibility.Hidden;
                if (newGroup == null)
                {
                    ContextColor = Colors.Transparent;
                    HasContextGroup = false;
                }
            }
        }

        /// <summary>
        /// Returns null when KeyTipsController sets no DependencyObject for this tab. Otherwise,
        /// the tip's action selects the tab through Dispatcher.BeginInvoke, so the selection
        /// happens later on the dispatcher rather than during the key handling. The tips found in
        /// Content are added flat as this tip's children.
        /// </summary>
        public KeyTip GetKeyTips()
        {
            KeyTip item = new KeyTip();
            KeyTipsController.GetKeyTips(this, item);
            if (item.DependencyObject != null)
            {
                item.Action = delegate
                {
                    this.Dispatcher.BeginInvoke(new ThreadStart(delegate
                    {
                        IsSelected = true;
                    }), new object[0]);
                };

                KeyTip item2 = new KeyTip();

                KeyTipsController.GetKeyTips(Content as DependencyObject, item2);

                if (item2.Items.Count > 0)
                    item.Items.AddRange(item2.Items);

                return item;
            }
            else
                return null;
        }
    }

}
