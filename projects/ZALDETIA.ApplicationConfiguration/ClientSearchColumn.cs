namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// The client table column a client search field shows. No file of the tree names a column;
    /// the configuration gives it by name or number.
    /// </summary>
    public enum ClientSearchColumn
    {
    }
}
