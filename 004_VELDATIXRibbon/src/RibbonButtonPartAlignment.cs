/*
 * Lists four placements, Top through Right, with explicit values zero to three.
 */
namespace VELDATIX.Ribbon
{
    public enum RibbonButtonPartAlignment
    {
        Top = 0,
        Bottom = 1,
        Left = 2,
        Right = 3
    }
}
