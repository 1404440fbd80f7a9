using System.Windows;

namespace Dralarel.Wpf.Localization
{
    /// <summary>
    /// RescanVisualTree marks a tree whose Localize values follow language switches. They are
    /// dynamic resource references, which WPF re-resolves itself when LanguageManager swaps the
    /// merged dictionary, so the flag only needs to be settable.
    /// </summary>
    public static class LocalizeManager
    {
        public static readonly DependencyProperty RescanVisualTreeProperty =
            DependencyProperty.RegisterAttached("RescanVisualTree", typeof(bool), typeof(LocalizeManager));

        public static bool GetRescanVisualTree(DependencyObject obj)
        {
            return (bool)obj.GetValue(RescanVisualTreeProperty);
        }

        public static void SetRescanVisualTree(DependencyObject obj, bool value)
        {
            obj.SetValue(RescanVisualTreeProperty, value);
        }
    }
}
