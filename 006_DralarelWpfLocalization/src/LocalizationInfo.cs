using System.Windows;
using System.Windows.Controls;

namespace Dralarel.Wpf.Localization
{
    /// <summary>
    /// SetKey="key" makes the content of a ContentControl a dynamic reference to that key in the
    /// merged language dictionary.
    /// </summary>
    public static class LocalizationInfo
    {
        public static readonly DependencyProperty SetKeyProperty =
            DependencyProperty.RegisterAttached("SetKey", typeof(string), typeof(LocalizationInfo), new PropertyMetadata(OnSetKeyChanged));

        public static string GetSetKey(DependencyObject obj)
        {
            return (string)obj.GetValue(SetKeyProperty);
        }

        public static void SetSetKey(DependencyObject obj, string value)
        {
            obj.SetValue(SetKeyProperty, value);
        }

        private static void OnSetKeyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((FrameworkElement)d).SetResourceReference(ContentControl.ContentProperty, e.NewValue);
        }
    }
}
