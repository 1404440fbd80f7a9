namespace VELDATIX.Ribbon.Common
{
    /// <summary>
    /// Names of the values the ribbon's licence keeps in the registry.
    /// </summary>
    internal static class AssemblyInfo
    {
        public const string LIC = "LIC";
        public const string RibbonOldLicStart = "RibbonOldLicStart";
        public const string RibbonNewLicStart = "RibbonNewLicStart";
        public const string RibbonLicKey = "RibbonLicKey";
    }
}
