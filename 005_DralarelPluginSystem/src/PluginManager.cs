/*
 * Finds plugins by loading each top-level .dll in a folder and creating an instance of every
 * public, non-abstract type that has an interface with T's name. Results are returned as one list
 * of T.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace Dralarel.PluginSystem
{
    public static class PluginManager
    {
        #region Public Methods

        public static List<T> GetPlugins<T>(string directoryPath)
            where T : IPlugin
        {
            // A null or empty path throws, while a path to a missing directory returns an empty
            // list.
            if (string.IsNullOrEmpty(directoryPath))
                throw new NullReferenceException("directoryPath");

            List<T> result = new List<T>();

            // Directory exists?
            if (!Directory.Exists(directoryPath))
                return result;

            string[] assemblies = Directory.GetFiles(directoryPath, "*.dll", SearchOption.TopDirectoryOnly);

            foreach (string assemblyFile in assemblies)
            {
                // An exception in one file skips that file's remaining types but keeps instances
                // already added, then moves on to the next file.
                try
                {
                    // Assembly.LoadFile needs an absolute path, so relative entries are expanded
                    // first.
                    Assembly assemblyItem = Assembly.LoadFile(Path.GetFullPath(assemblyFile));

                    // Enumerate types in dll
                    foreach (Type type in assemblyItem.GetTypes())
                    {
                        // If it implements our interface instantiate it and add to items list
                        // Does item implement required interface
                        Type interfaceItem = type.GetInterface(typeof(T).Name);
                        // Interfaces are matched by simple name only, so T's namespace is not
                        // compared.
                        if ((interfaceItem != null) && (!type.IsAbstract) && type.IsPublic)
                        {
                            // Instantiate object
                            T plugin = (T)Activator.CreateInstance(type);

                            // Add to list of all loaded objects
                            result.Add(plugin);
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
            return result;
        }

        #endregion Public Methods
    }
}
