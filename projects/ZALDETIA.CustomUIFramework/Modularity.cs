using System;
using System.Collections.Generic;
using System.Linq;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Views;

namespace ZALDETIA.CustomUIFramework.Modularity
{
    /// <summary>A custom module: the bootstrapper creates it by class name and initializes it for one region.</summary>
    public interface IModule : IDisposable
    {
        void Initialize(IModuleInitializationInfo moduleInitializationInfo);
        IEventAggregator GlobalEventAggregator { get; set; }
        IEventAggregator RegionEventAggregator { get; set; }
        IView View { get; set; }
    }

    /// <summary>What a module is handed: the host's arguments for the region and the two aggregators.</summary>
    public interface IModuleInitializationInfo
    {
        object ModuleInitializationArgs { get; }
        IEventAggregator RegionEventAggregator { get; }
        IEventAggregator GlobalEventAggregator { get; }
    }

    internal class ModuleInitializationInfo : IModuleInitializationInfo
    {
        public object ModuleInitializationArgs { get; set; }
        public IEventAggregator RegionEventAggregator { get; set; }
        public IEventAggregator GlobalEventAggregator { get; set; }
    }

    /// <summary>Names a module's class and the assembly it is loaded from.</summary>
    public class ModuleInfo
    {
        public string ModuleName { get; set; }
        public string AssemblyName { get; set; }
        public string ClassName { get; set; }
    }

    /// <summary>Places a module in a named region of the host.</summary>
    public class ModuleRegionMap
    {
        public ModuleInfo ModuleInfo { get; set; }
        public string RegionName { get; set; }
    }

    public class ModuleRegionMapCatalog
    {
        private readonly List<ModuleRegionMap> m_oMappings = new List<ModuleRegionMap>();

        public void AddMapping(ModuleRegionMap mapping)
        {
            m_oMappings.Add(mapping);
        }

        /// <summary>The mappings of one region, in the order they were added.</summary>
        internal IList<ModuleRegionMap> GetMappings(string regionName)
        {
            return m_oMappings.Where(m => m.RegionName == regionName).ToList();
        }
    }
}
