namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>The provider a parts database is reached through; none (null) means SQL Server's own client.</summary>
    public enum DataProviderType
    {
        Jet,
        /// <summary>Jet's other name: DataAccessCommon opens it over OLE DB and asks it in Jet's SQL (Now(), true/false).</summary>
        SqlServerByParadigm = Jet,
        /// <summary>Jet's other name where DataAccessCommon binds a client ID as text, as LocalDataAccess binds its own.</summary>
        DatabaseOleDB = Jet,
    }
}
