namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>Where unit configurations are stored besides SQL: nowhere else, or Azure blob storage.</summary>
    public enum UnitConfigurationStorageLocation
    {
        NotSpecified,
        Azure
    }
}
