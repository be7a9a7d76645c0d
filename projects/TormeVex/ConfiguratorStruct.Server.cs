/*
 * Declares the version record's data members as auto-properties. In the CallConfigurator part,
 * PKDLLInfo reads PKVersionXML lazily. Clone uses MemberwiseClone, so the dictionary and list
 * properties here are shared between a record and its clones.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class ConfiguratorStruct
    {
        public string AssemblyName { get; set; }
        public string ClassName { get; set; }
        public Guid ConfiguratorID { get; set; }
        public string ConfiguratorName { get; set; }
        public DateTime LastUpdateCheck { get; set; }
        public int TTL { get; set; }
        public int VersionNumber { get; set; }
        public Guid Version { get; set; }
        public string WorkingPath { get; set; }
        public int PKVersion { get; set; }
        public int ConfiguratorType { get; set; }
        public int IncrementalPKType { get; set; }
        public int CompiledPKDLLType { get; set; }
        public int LocalDataAccessType { get; set; }
        /// <summary>
        /// PKDLLInfo parses this only while its cached list is null, so a change made here after
        /// the first read does not refresh that list.
        /// </summary>
        public string PKVersionXML { get; set; }
        public Dictionary<int, int> BrandPKVersionInformation { get; set; }
        public List<int> BrandIDs { get; set; }
        public string GlobalChanges { get; set; }
        public string Preferences { get; set; }
        public string GlobalChangesSeries { get; set; }
        public string SecondaryClassName { get; set; }
        public string SecondaryConfiguratorName { get; set; }
        public ConfiguratorClasses ClassToLoad { get; set; }
    }
}
