/*
 * Three choices of showing image with header, image alone, or header alone.
 */
namespace VELDATIX.Ribbon
{
    public enum RibbonButtonPartVisibility
    {
        ImageAndHeader = 0,
        ImageOnly = 1,
        HeaderOnly = 2
    }
}
