namespace WeltaRia.Data
{
    /// <summary>
    /// The brand's window of an ID, which a window set's saved windows are read back on; WeltaRia.Data's
    /// IAppDataAccess extends it, as its LocalDataAccess and RemoteDataAccess hold it.
    /// </summary>
    public interface IWindowDataAccess
    {
        object GetWindow(int WID, object windowSet);
    }
}
