using System.ComponentModel;

namespace VELDATIX.Shared
{
    /// <summary>
    /// Runs the licence check of a control through the LicenseProvider attribute on its class.
    /// </summary>
    public class Helper
    {
        public void Validate(object control)
        {
            LicenseManager.Validate(control.GetType(), control);
        }
    }
}
