/*
 * Defines a ComboBox subclass whose static constructor makes it use the default style keyed by its
 * own type instead of the one ComboBox uses.
 */
using VELDATIX.Ribbon.Common;
using System.Windows;
using System.Windows.Controls;

namespace VELDATIX.Ribbon
{
    public class RibbonComboBox : ComboBox
    {
        /// <summary>
        /// Class constructor
        /// </summary>
        static RibbonComboBox()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonComboBox),
            new FrameworkPropertyMetadata(typeof(RibbonComboBox)));
        }
    }
}
