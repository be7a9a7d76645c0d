/*
 * Holds six settings for remote unit configuration access; the constructor copies them into
 * get-only properties without checks, so nulls and empty strings are kept as given.
 */
namespace FENMERO.UnitConfigurationDataAccess
{
    /// <summary>
    /// Immutable holder of what RemoteUnitConfigurationDataAccess reads: the SQL connection string, the PO
    /// option and the blob storage settings.
    /// </summary>
    public class RemoteUnitConfigurationDataAccessConfiguration
    {
        /// <summary>
        /// Location, token and key are all strings, so passing them in the wrong order still
        /// compiles.
        /// </summary>
        public RemoteUnitConfigurationDataAccessConfiguration(string connectionString, bool enablePOFunctionality, Configuration.BlobConfiguration.ProviderTypes unitConfigurationProvider, string unitConfigurationLocation, string unitConfigurationToken, string unitConfigurationKey)
        {
            this.ConnectionString = connectionString;
            this.EnablePOFunctionality = enablePOFunctionality;
            this.UnitConfigurationProvider = unitConfigurationProvider;
            this.UnitConfigurationLocation = unitConfigurationLocation;
            this.UnitConfigurationToken = unitConfigurationToken;
            this.UnitConfigurationKey = unitConfigurationKey;
        }

        public string ConnectionString { get; }

        public bool EnablePOFunctionality { get; }

        /// <summary>
        /// The provider already has the BlobConfiguration.ProviderTypes type, so no cast is needed
        /// as in DataAccess.
        /// </summary>
        public Configuration.BlobConfiguration.ProviderTypes UnitConfigurationProvider { get; }

        public string UnitConfigurationLocation { get; }

        public string UnitConfigurationToken { get; }

        public string UnitConfigurationKey { get; }
    }
}
