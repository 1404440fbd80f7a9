using System;
using System.Windows;
using System.Windows.Markup;

namespace Dralarel.Wpf.Localization
{
    /// <summary>
    /// {Localize key} gives the key's value from the language dictionary that LanguageManager merges
    /// into the application resources. It is a dynamic resource reference, so a language switch
    /// updates it.
    /// </summary>
    public class Localize : MarkupExtension
    {
        /// <summary>
        /// Names a dictionary file for the element; keys are still looked up in the merged
        /// language dictionary.
        /// </summary>
        public static readonly DependencyProperty DictionaryProperty =
            DependencyProperty.RegisterAttached("Dictionary", typeof(string), typeof(Localize));

        private readonly string _key;

        public Localize(string key)
        {
            _key = key;
        }

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            return new DynamicResourceExtension(_key).ProvideValue(serviceProvider);
        }

        public static string GetDictionary(DependencyObject obj)
        {
            return (string)obj.GetValue(DictionaryProperty);
        }

        public static void SetDictionary(DependencyObject obj, string value)
        {
            obj.SetValue(DictionaryProperty, value);
        }
    }
}
