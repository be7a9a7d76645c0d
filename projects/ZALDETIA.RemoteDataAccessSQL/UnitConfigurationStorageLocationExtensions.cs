using System;
using ZALDETIA.ApplicationConfiguration;
using ProviderTypes = FENMERO.UnitConfigurationDataAccess.Configuration.BlobConfiguration.ProviderTypes;

namespace ZALDETIA.RemoteDataAccessSQL
{
    internal static class UnitConfigurationStorageLocationExtensions
    {
        /// <summary>The unit configuration data access's provider of the configured storage location (the same names).</summary>
        public static ProviderTypes Convert(this UnitConfigurationStorageLocation location)
        {
            return (ProviderTypes)Enum.Parse(typeof(ProviderTypes), location.ToString());
        }
    }
}
