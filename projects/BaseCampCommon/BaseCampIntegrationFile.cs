/*
 * One integration file: its name, its version string and its downloaded bytes.
 */
namespace BaseCampCommon
{
    public class BaseCampIntegrationFile
    {
        public string FileName = string.Empty;
        public string FileVersion = string.Empty;
        public byte[] FileData = new byte[0];
    }
}
