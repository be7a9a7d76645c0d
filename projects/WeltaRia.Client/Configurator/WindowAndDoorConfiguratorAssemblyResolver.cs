using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace WeltaRia
{
    /// <summary>
    /// Created by CallConfigurator (ZALDETIA.CallOldParadigm) in the configurator's own AppDomain before the configurator (its class name
    /// with "AssemblyResolver"): an assembly the domain's base (the version's working folder) lacks is loaded from the
    /// calling program's folder, else from the other configurators' working folders under it.
    /// </summary>
    public class WindowAndDoorConfiguratorAssemblyResolver
    {
        private readonly List<string> folders;

        public WindowAndDoorConfiguratorAssemblyResolver(string callParadigmPath, List<string> workingPaths)
        {
            folders = new List<string> { callParadigmPath };
            folders.AddRange(workingPaths.Select(path => Path.Combine(callParadigmPath, path)));
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;
        }

        private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            string fileName = new AssemblyName(args.Name).Name + ".dll";
            foreach (string folder in folders)
                if (File.Exists(Path.Combine(folder, fileName)))
                    return Assembly.LoadFrom(Path.Combine(folder, fileName));
            return null;
        }
    }
}
