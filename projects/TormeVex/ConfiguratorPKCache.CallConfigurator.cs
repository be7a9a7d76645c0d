using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The PK data a configurator built once for the application, handed to the next configurator of its type.</summary>
    public class ConfiguratorPKCache
    {
        public ConfiguratorTypes ConfiguratorType { get; set; }

        /// <summary>The configurator version the cache is for; Guid.Empty for any.</summary>
        public Guid LimitedToVersion { get; set; }

        public object PKDataCache { get; set; }
    }

    /// <summary>The application's PK caches by configurator type.</summary>
    public class ConfiguratorPKCacheList : Dictionary<ConfiguratorTypes, ConfiguratorPKCache>
    {
    }

    /// <summary>The latest PK version number of each configurator type.</summary>
    public class ConfiguratorLatestVersionList : Dictionary<ConfiguratorTypes, int>
    {
    }
}
