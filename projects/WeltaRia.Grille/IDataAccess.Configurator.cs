namespace WeltaRia.Data
{
    /// <summary>The members the configurator reads through a model object's data access (LocalDataAccess and RemoteDataAccess hold them).</summary>
    public partial interface IDataAccess : System.IDisposable
    {
        string ConfiguratorImagesPath { get; }
        System.Globalization.CultureInfo ReportsCulture { get; set; }
        object GetLibrary();
        object GetGrilleEngine();
        int GetTokenNodeID(string tokenNodeName);
        object GetWindowGroupStandardObject();
        object GetWindowSet(int WSID);
        object GetWindowSet(int WSID, bool checkProductFilters);
        object GetWindowSetHMull(int WSID);
        object GetWindowSetVMull(int WSID);
    }
}
