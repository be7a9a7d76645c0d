namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Immutable holder of the blob storage settings for unit configurations: the provider, the container
    /// URL with its sub-folder, the access token and the key.
    /// </summary>
    public class UnitConfigurationBlobStorageConfiguration
    {
        public UnitConfigurationBlobStorageConfiguration(UnitConfigurationStorageLocation storageLocation, string unitConfigurationLocation, string unitConfigurationToken, string unitConfigurationKey)
        {
            this.StorageLocation = storageLocation;
            this.UnitConfigurationLocation = unitConfigurationLocation;
            this.UnitConfigurationToken = unitConfigurationToken;
            this.UnitConfigurationKey = unitConfigurationKey;
        }

        public UnitConfigurationStorageLocation StorageLocation { get; }

        public string UnitConfigurationLocation { get; }

        public string UnitConfigurationToken { get; }

        public string UnitConfigurationKey { get; }
    }
}
