/*
 * Builds relative URIs of the form /AssemblyName;component/File and loads the referenced component
 * through Application.LoadComponent, cast to the requested type.
 */
using System;
using System.Windows;

namespace Dralarel.Wpf.Localization
{
    public static class ResourceUtils
    {
        public static Uri GetResourceLocatorFromAssembly(string assemblyName, string resourceFileName)
        {
            return new Uri(string.Format("/{0};component/{1}", assemblyName, resourceFileName), UriKind.Relative);
        }

        public static T GetResourceObject<T>(string assemblyName, string resourceFileName) where T : class
        {
            Uri resourceLocator = GetResourceLocatorFromAssembly(assemblyName, resourceFileName);
            // The as cast yields null when the loaded object is not a T.
            return Application.LoadComponent(resourceLocator) as T;
        }
    }
}
