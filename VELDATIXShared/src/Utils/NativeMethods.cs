using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace VELDATIX.Shared.Utils
{
    public static class NativeMethods
    {
        /// <summary>
        /// The mouse position on the screen when relativeTo is null, otherwise relative to that
        /// visual; read through WPF's own mouse device.
        /// </summary>
        public static Point GetMousePosition(Visual relativeTo)
        {
            if (relativeTo != null)
                return Mouse.GetPosition((IInputElement)relativeTo);
            Window window = Application.Current.MainWindow;
            return window.PointToScreen(Mouse.GetPosition(window));
        }
    }
}
