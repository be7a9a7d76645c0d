namespace WeltaRia
{
    /// <summary>
    /// What a vendor's system calls on the client through .NET Remoting (TCP, URI "VendorSystem",
    /// on the port the client writes to its VendorModePortFile).
    /// </summary>
    public interface IVendorRemoteInterface
    {
        bool IsAlive();
        string GetVersion();
        bool RunFunction(string InputData, out string OutPutData);
        bool ShutDown();
        bool HasException { get; }
        string RemoteErrorMessages { get; }
        event OnQuoteClosed QuoteClosed;
    }
}
