/*
 * Checks that PluginManager.GetPlugins loads one instance of each public, non-abstract IPlugin
 * type found in a folder's assemblies and skips files that are not assemblies. It also checks that
 * a missing folder gives an empty list, while an empty path throws.
 */
using System;
using System.IO;
using System.Linq;
using Dralarel.PluginSystem;
using Xunit;

namespace CSharpTests
{
    /// <summary>
    /// Only FirstPlugin and SecondPlugin should come back; the abstract and internal classes are
    /// here to prove they are left out.
    /// </summary>
    public class FirstPlugin : IPlugin { }
    public class SecondPlugin : IPlugin { }
    public abstract class AbstractPlugin : IPlugin { }
    internal class HiddenPlugin : IPlugin { }

    public class PluginManagerTests
    {
        [Fact]
        public void GetPlugins_LoadsEachPublicConcreteImplementationFromTheFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "plugins-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                string self = typeof(PluginManagerTests).Assembly.Location;
                File.Copy(self, Path.Combine(dir, Path.GetFileName(self)));
                // A file that is not an assembly must be skipped without failing the rest of the
                // scan.
                File.WriteAllText(Path.Combine(dir, "broken.dll"), "not an assembly");

                var names = PluginManager.GetPlugins<IPlugin>(dir)
                    .Select(p => p.GetType().Name).OrderBy(n => n).ToList();

                Assert.Equal(new[] { "FirstPlugin", "SecondPlugin" }, names);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void GetPlugins_MissingFolderGivesEmptyList_EmptyPathThrows()
        {
            Assert.Empty(PluginManager.GetPlugins<IPlugin>(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))));
            Assert.ThrowsAny<Exception>(() => PluginManager.GetPlugins<IPlugin>(""));
        }
    }
}
