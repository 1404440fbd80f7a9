namespace Dralarel.PluginSystem
{
    /// <summary>
    /// Marks a type that PluginManager loads from a plug-in folder.
    /// </summary>
    public interface IPlugin
    {
    }
}
