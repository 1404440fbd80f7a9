/*
 * Colour scheme names; an unset ColorScheme.Scheme reads as Blue, value 0.
 */
namespace VELDATIX.Shared.ColorSchemes
{
    public enum Scheme
    {
        Blue = 0,
        Default = 5
    }
}
