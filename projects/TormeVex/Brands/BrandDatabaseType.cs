namespace TormeVex.Brands
{
    /// <summary>The kind of database a brand's local data is kept in.</summary>
    public enum BrandDatabaseType
    {
        NotFound,
        Access,
        SqlLite,
        SqlServer,
        AccessDB = Access,
        AccessPPlusDB = Access,
        SQLite = SqlLite,
        SqliteDB = SqlLite,
        MDB = Access,
        MSAccess = Access,
        SQLLITE = SqlLite,
    }
}
