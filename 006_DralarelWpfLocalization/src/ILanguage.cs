/*
 * Contract for a language plugin exposing its code, display name and localized resource
 * dictionary.
 */
using System.Windows;
using Dralarel.PluginSystem;

namespace Dralarel.Wpf.Localization
{
    public interface ILanguage : IPlugin
    {
        string LanguageCode { get; }
        string LanguageName { get; }

        ResourceDictionary GetLanguageResourceDictionary();
    }
}
