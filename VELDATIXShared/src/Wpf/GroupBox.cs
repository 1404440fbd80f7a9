namespace VELDATIX.Shared.Wpf
{
    /// <summary>
    /// A headered frame around one child; it takes the system GroupBox look.
    /// </summary>
    public class GroupBox : System.Windows.Controls.GroupBox
    {
    }
}
