namespace WeltaRia.Data
{
    /// <summary>The kind of database a brand's data access reads.</summary>
    public enum SQLConnectionType
    {
        OLEDB,
        SQLite,
        SQLServer,
        Access,
        MSAccess,
        MySQL
    }
}
