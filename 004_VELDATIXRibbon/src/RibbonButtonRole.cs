/*
 * Two roles; ButtonDropDown is value zero, so an unset field defaults to it.
 */
namespace VELDATIX.Ribbon
{
    public enum RibbonButtonRole
    {
        ButtonDropDown = 0,
        MenuItem = 1
    }
}
