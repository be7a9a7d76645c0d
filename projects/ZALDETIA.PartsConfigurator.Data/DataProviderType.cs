namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>The provider a parts database is reached through; none (null) means SQL Server's own client.</summary>
    public enum DataProviderType
    {
        Jet,
        SqlServerByParadigm,
        DatabaseOleDB,
    }
}
