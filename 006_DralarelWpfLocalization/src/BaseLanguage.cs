using System.Reflection;
using System.Windows;

namespace Dralarel.Wpf.Localization
{
    public abstract class BaseLanguage : ILanguage
    {
        protected abstract string LanguageResourceDictionaryFileName { get; }
        public abstract string LanguageCode { get; }
        public abstract string LanguageName { get; }

        public ResourceDictionary GetLanguageResourceDictionary()
        {
            // The dictionary must be read from the plugin's own assembly, so each language names
            // where its file lives.
            Assembly resourceAssembly = GetPluginAssembly();
            // The short assembly name is used as the component prefix in the resource path.
            return ResourceUtils.GetResourceObject<ResourceDictionary>(resourceAssembly.GetName().Name, LanguageResourceDictionaryFileName);
        }

        protected abstract Assembly GetPluginAssembly();
    }
}
