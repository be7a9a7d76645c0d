using System;
using System.IO;
using System.Reflection;

namespace WeltaRia
{
    /// <summary>Creates a conformance rule from the assembly and class its definition names.</summary>
    public static class PKConformanceRulesStatic
    {
        /// <summary>
        /// Loads the assembly (a file name is taken from the program's folder) and creates the class;
        /// null when either can't be had or the class is no conformance rule.
        /// </summary>
        public static ARunPKConformanceRule CreateRunConformanceRule(string assemblyName, string className)
        {
            try
            {
                string path = Path.IsPathRooted(assemblyName) ? assemblyName : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, assemblyName);
                Assembly assembly = File.Exists(path) ? Assembly.LoadFrom(path) : Assembly.Load(Path.GetFileNameWithoutExtension(assemblyName));
                Type type = assembly.GetType(className, false);
                return type == null ? null : Activator.CreateInstance(type) as ARunPKConformanceRule;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
