using System;
using TormeVex;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The two members of IDataAccess that ZALDETIA.CallOldParadigm's CallConfigurator calls and the server data access did not declare.</summary>
    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>The version with its primary configurator class.</summary>
        public ConfiguratorStruct GetVersionInfo(Guid VersionID)
        {
            return GetVersionInfo(VersionID, ConfiguratorClasses.Primary);
        }

        public abstract bool CatalogVersionFilteringRulesEnabled { get; }
    }
}
