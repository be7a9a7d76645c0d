namespace TormeVex
{
    public class UploadQuoteErrorLoggingInfo
    {
    }
}
