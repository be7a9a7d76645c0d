/*
 * Describes a group of PK tests: its ID and name, owning client, configurator type and class,
 * business and market segments, manufacturer flag and group type.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestGroup
    {
        public int PKTestGroupID { get; set; }
        public ConfiguratorTypes ConfiguratorType { get; set; }
        public string Name { get; set; }
        public Guid ClientID { get; set; }
        public bool Manufacturer { get; set; }
        public int BusinessSegmentID { get; set; }
        /// <summary>
        /// Unlike BusinessSegmentID, this segment ID is a string.
        /// </summary>
        public string MarketSegmentID { get; set; }
        public ConfiguratorClasses ConfiguratorClass { get; set; }
        public TormeVex.PKTestGroupTypes PKTestGroupType { get; set; }

    }
}
