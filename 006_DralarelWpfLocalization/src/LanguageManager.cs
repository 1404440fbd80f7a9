/*
 * Discovers language plugins in a directory, keys them by language code with the default language
 * included, and switches the active language by swapping its resource dictionary into the supplied
 * dictionary's merged dictionaries. The constructor loads the languages once. Setting
 * CurrentLanguageCode or CurrentLanguage removes the dictionary this manager added last before
 * adding the new one, so at most one of its language dictionaries is merged at a time. Unknown
 * codes and null fall back to the default language.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using Dralarel.PluginSystem;

namespace Dralarel.Wpf.Localization
{
    public class LanguageManager
    {
        private readonly ILanguage _defaultLanguage;
        private readonly string _languagePluginsDirectory;
        private readonly Dictionary<string, ILanguage> _languages;
        private readonly ResourceDictionary _resources;

        private ILanguage _currentLanguage;
        private ResourceDictionary _currentLanguageResourceDictionary;

        public LanguageManager(ResourceDictionary resources, ILanguage defaultLanguage, string languagePluginsDirectory)
        {
            if (resources == null) throw new ArgumentNullException("resources");
            if (defaultLanguage == null) throw new ArgumentNullException("defaultLanguage");
            if (languagePluginsDirectory == null) throw new ArgumentNullException("languagePluginsDirectory");

            _resources = resources;
            _defaultLanguage = defaultLanguage;
            _languagePluginsDirectory = languagePluginsDirectory;

            _languages = LoadAvailableLanguages();
        }

        public List<ILanguage> AvailableLanguages
        {
            // Returns a new list on each call, so changing it does not affect the loaded
            // languages.
            get { return new List<ILanguage>(_languages.Values); }
        }

        public string CurrentLanguageCode
        {
            get { return CurrentLanguage != null ? CurrentLanguage.LanguageCode : string.Empty; }
            set
            {
                // Switches only when the code differs, and an unknown code such as "xx" selects
                // the default language.
                if (CurrentLanguage == null || CurrentLanguage.LanguageCode != value)
                    CurrentLanguage = _languages.ContainsKey(value) ? _languages[value] : _defaultLanguage;
            }
        }
        public ILanguage CurrentLanguage
        {
            get { return _currentLanguage; }
            set
            {
                // Assigning the same instance again returns early, so its resource dictionary is
                // not reloaded.
                if (_currentLanguage == value) return;
                _currentLanguage = value ?? _defaultLanguage;
                SetCurrentLanguageResourceDictionary(_currentLanguage.GetLanguageResourceDictionary());
            }
        }

        private void SetCurrentLanguageResourceDictionary(ResourceDictionary resourceDictionary)
        {
            Collection<ResourceDictionary> mergedDictionaries = _resources.MergedDictionaries;
            // On the first switch the stored dictionary is still null, so nothing is removed.
            if (mergedDictionaries.Contains(_currentLanguageResourceDictionary))
                mergedDictionaries.Remove(_currentLanguageResourceDictionary);
            mergedDictionaries.Add(resourceDictionary);
            _currentLanguageResourceDictionary = resourceDictionary;
        }

        private Dictionary<string, ILanguage> LoadAvailableLanguages()
        {
            List<ILanguage> languages = PluginManager.GetPlugins<ILanguage>(_languagePluginsDirectory);
            var languagesDictionary = new Dictionary<string, ILanguage>(languages.Count);
            // The default language is added first, so a plugin that reports the same code is
            // skipped and cannot replace it; among plugins sharing a code, the first one returned
            // is kept.
            languagesDictionary.Add(_defaultLanguage.LanguageCode, _defaultLanguage);
            foreach (ILanguage language in languages)
            {
                if (!languagesDictionary.ContainsKey(language.LanguageCode))
                    languagesDictionary.Add(language.LanguageCode, language);
            }
            return languagesDictionary;
        }
    }
}
