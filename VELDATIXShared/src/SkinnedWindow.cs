using System.Windows;

namespace VELDATIX.Shared
{
    /// <summary>
    /// A window whose template keeps a 30-unit title row above its content. ShowTitle hides the
    /// title text but keeps the row, so a ribbon can move its tab row up into it.
    /// </summary>
    public class SkinnedWindow : Window
    {
        public static readonly DependencyProperty ShowTitleProperty =
            DependencyProperty.Register("ShowTitle", typeof(bool), typeof(SkinnedWindow), new PropertyMetadata(true));

        static SkinnedWindow()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(SkinnedWindow), new FrameworkPropertyMetadata(typeof(SkinnedWindow)));
        }

        public bool ShowTitle
        {
            get { return (bool)GetValue(ShowTitleProperty); }
            set { SetValue(ShowTitleProperty, value); }
        }
    }
}
