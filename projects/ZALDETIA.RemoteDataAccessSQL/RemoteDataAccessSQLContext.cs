namespace ZALDETIA.IDataAccess
{
    /// <summary>Which program the data access serves; some of them skip loading unit drawings.</summary>
    public enum RemoteDataAccessSQLContext
    {
        Default,
        PluginWeb,
        YouPlanItSales,
        SelectDoc,
        ConfigWcf
    }
}
