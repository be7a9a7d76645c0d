using System.Xml;

namespace BaseCampCommon
{
    /// <summary>Settings of the licensed integration, Integration\Integration.config.enc.</summary>
    public class BaseCampIntegrationSettings
    {
        /// <summary>Milliseconds between integration runs; one hour unless the file says otherwise.</summary>
        public int RunInterval = 3600000;

        public void LoadFromConfig(string FilePath)
        {
            XmlElement oRoot = Encryption.LoadXml(FilePath);
            int iRunInterval;
            if (oRoot != null && int.TryParse(ClientConfigList.Text(oRoot, "RunInterval"), out iRunInterval))
                RunInterval = iRunInterval;
        }
    }
}
