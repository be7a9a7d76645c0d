namespace WeltaRia
{
    /// <summary>The kind of local data access a configurator reads its PK through.</summary>
    public enum LocalDataAccessTypes
    {
        ADONET,
        OLEDB,
        PPDataAccess,
    }
}
