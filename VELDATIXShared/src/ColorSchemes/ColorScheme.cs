namespace VELDATIX.Shared.ColorSchemes
{
    /// <summary>
    /// The colour scheme chosen for the whole process.
    /// </summary>
    public static class ColorScheme
    {
        public static Scheme Scheme { get; set; }
    }
}
