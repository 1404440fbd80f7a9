/*
 * Shows a group of linked ribbon tabs and, on each mouse press anywhere inside it, selects the
 * next tab in LinkedTabs in turn, wrapping back to the first. LinkedTabs starts empty and callers
 * fill it. The Color dependency property holds the group's colour, and the default style is looked
 * up by this type.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.ComponentModel;
using VELDATIX.Ribbon.Common;

namespace VELDATIX.Ribbon
{
    [LicenseProvider(typeof(VELDATIXLicenseProvider))]
    public class ContextGroup : ContentControl
    {
        private ObservableCollection<RibbonTab> groupTabs;

        static ContextGroup()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ContextGroup), new FrameworkPropertyMetadata(typeof(ContextGroup)));
        }

        public ContextGroup()
        {
            groupTabs = new ObservableCollection<RibbonTab>();
        }

        private int lastSelect = -1;

        protected override void OnPreviewMouseDown(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDown(e);
            if (groupTabs.Count == 0)
                return;
            // Round-robin index. With three tabs it goes -1→0, then 1, then 2, then wraps to 0. If
            // the tab at that index is not Visible, nothing is selected for this press, and the
            // next press moves on to the following tab.
            lastSelect += 1;
            if (lastSelect > groupTabs.Count - 1)
                lastSelect = 0;
            if (groupTabs[lastSelect].Visibility == Visibility.Visible)
                groupTabs[lastSelect].IsSelected = true;
        }
        public ObservableCollection<RibbonTab> LinkedTabs
        {
            get { return groupTabs; }
        }

        #region Dependency Properties

        public static readonly DependencyProperty ColorProperty = DependencyProperty.Register(
            "Color",
            typeof(Color),
            typeof(ContextGroup),
            new PropertyMetadata());

        public Color Color
        {
            get { return (Color)GetValue(ColorProperty); }
            set { SetValue(ColorProperty, value); }
        }

        #endregion Dependency Properties
    }
}
