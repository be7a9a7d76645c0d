namespace BaseCampCommon
{
    /// <summary>A file of Base Camp itself as the web services list it: its name under the app folder ("\name"), length and MD5 hash.</summary>
    public class BaseCampFile
    {
        public string FileName = string.Empty;
        public long FileLength = 0;
        public byte[] FileHash = new byte[0];
        public byte[] FileData = new byte[0];
    }
}
