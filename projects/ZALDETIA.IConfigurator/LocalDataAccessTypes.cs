namespace WeltaRia
{
    /// <summary>The kind of local data access a configurator reads its PK through.</summary>
    public enum LocalDataAccessTypes
    {
        ADONET,
        OLEDB,
        PPDataAccess,
        // The callers' other names of the local file database (RunUnitTestTemplate's unit test template: MSAccess, SqlLite;
        // CydeTro's charges and PK: DataAccess, SQLite).
        MSAccess = OLEDB,
        SqlLite = OLEDB,
        DataAccess = OLEDB,
        SQLite = OLEDB,
    }
}
