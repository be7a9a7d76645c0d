namespace WeltaRia.Data
{
    /// <summary>
    /// The brand's window of an ID, which a window set's saved windows are read back on, and a window
    /// standard's text, which a window set standard's windows are loaded with; WeltaRia.Data's
    /// IAppDataAccess extends it, as its LocalDataAccess and RemoteDataAccess hold it.
    /// </summary>
    public interface IWindowDataAccess
    {
        object GetWindow(int WID, object windowSet);
        string GetWindowStandard(System.Guid StandardID);
    }
}
