using System;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The configurator and PK versions a finished line is stamped with.</summary>
    public class ConfiguratorVersionInfo
    {
        public Guid ConfiguratorID { get; set; }
        public Guid OverallVersionID { get; set; }
        public int OverallVerionNumber { get; set; }
        public Dictionary<int, Guid> BrandConfiguratorVersions { get; set; }
        public Dictionary<int, int> BrandPKVersions { get; set; }
    }
}
