/*
 * Declares one member, GetKeyTips, which returns a single KeyTip for keyboard navigation.
 */
namespace VELDATIX.Ribbon
{
    public interface IKeyNavigate
    {
        KeyTip GetKeyTips();
    }
}
