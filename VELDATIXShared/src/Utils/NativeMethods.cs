using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Media;

namespace VELDATIX.Shared.Utils
{
    public static class NativeMethods
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct POINT
        {
            public int X;
            public int Y;
        }

        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(out POINT point);

        /// <summary>
        /// The mouse position on the screen when relativeTo is null, otherwise relative to that
        /// visual.
        /// </summary>
        public static Point GetMousePosition(Visual relativeTo)
        {
            POINT p;
            GetCursorPos(out p);
            var screen = new Point(p.X, p.Y);
            return relativeTo == null ? screen : relativeTo.PointFromScreen(screen);
        }
    }
}
