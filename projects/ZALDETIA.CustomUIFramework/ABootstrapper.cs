using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Regions;

namespace ZALDETIA.CustomUIFramework
{
    /// <summary>
    /// A customer's custom UI: its catalogue names the modules of each host region. The host loads
    /// a region into a container with its arguments; the modules share the global aggregator with
    /// the host and each region's aggregator with that region's host.
    /// </summary>
    public abstract class ABootstrapper
    {
        public bool EnableLogging { get; set; } = true;

        public ModuleRegionMapCatalog ModuleRegionMapCatalog { get; private set; }

        public IEventAggregator GlobalEventAggregator { get; private set; }

        public virtual void Initialize()
        {
            GlobalEventAggregator = new EventAggregator();
            ModuleRegionMapCatalog = new ModuleRegionMapCatalog();
            ConfigureModuleRegionMapCatalog();
        }

        protected virtual void ConfigureModuleRegionMapCatalog()
        {
        }

        /// <summary>
        /// Creates and initializes the region's modules and adds their views that are controls to
        /// the container; null when no module is mapped to the region.
        /// </summary>
        public IRegionWrapper LoadCustomRegion(Control container, string regionName, object parameters)
        {
            var mappings = ModuleRegionMapCatalog.GetMappings(regionName);
            if (mappings.Count == 0)
                return null;
            var region = new RegionWrapper();
            foreach (ModuleRegionMap mapping in mappings)
            {
                if (EnableLogging)
                    Trace.WriteLine(string.Format("Loading module {0} ({1}, {2}) into region {3}", mapping.ModuleInfo.ModuleName,
                        mapping.ModuleInfo.ClassName, mapping.ModuleInfo.AssemblyName, regionName));
                Type moduleType = Assembly.Load(mapping.ModuleInfo.AssemblyName).GetType(mapping.ModuleInfo.ClassName, true);
                var module = (IModule)Activator.CreateInstance(moduleType, true);
                module.Initialize(new ModuleInitializationInfo
                {
                    ModuleInitializationArgs = parameters,
                    RegionEventAggregator = region.RegionEventAggregator,
                    GlobalEventAggregator = GlobalEventAggregator
                });
                if (module.View is Control view)
                    container.Controls.Add(view);
            }
            return region;
        }
    }
}
