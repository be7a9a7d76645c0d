/*
 * Holds the licensed integration name and user count and reads and writes them as encrypted XML.
 * Licences compare by value: two licences are equal when their name and count are equal.
 */
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>
    /// The integration licence that the Base Camp web services grant to this install, cached in
    /// Integration\IntegrationLicx.config.enc. It is licensed only with an integration name and at least one user.
    /// </summary>
    public class BaseCampIntegrationLicense
    {
        public string IntegrationName = string.Empty;
        public int LicensedUsers = 0;

        public bool Licensed
        {
            get { return !string.IsNullOrEmpty(IntegrationName) && LicensedUsers > 0; }
        }

        public void LoadFromConfig(string FilePath)
        {
            // Resetting first means a missing file leaves the licence unlicensed rather than
            // keeping the earlier values.
            IntegrationName = string.Empty;
            LicensedUsers = 0;
            XmlElement oRoot = Encryption.LoadXml(FilePath);
            if (oRoot == null) return;
            IntegrationName = ClientConfigList.Text(oRoot, "IntegrationName");
            // TryParse sets LicensedUsers to 0 on a missing or non-numeric value, which makes
            // Licensed false.
            int.TryParse(ClientConfigList.Text(oRoot, "LicensedUsers"), out LicensedUsers);
        }

        public void WriteConfig(string FilePath)
        {
            XmlDocument oDoc = new XmlDocument();
            XmlElement oRoot = oDoc.CreateElement("IntegrationLicense");
            oDoc.AppendChild(oRoot);
            ClientConfigList.Add(oRoot, "IntegrationName", IntegrationName);
            ClientConfigList.Add(oRoot, "LicensedUsers", LicensedUsers.ToString());
            Encryption.WriteXml(FilePath, oDoc.OuterXml);
        }

        public override bool Equals(object obj)
        {
            BaseCampIntegrationLicense oOther = obj as BaseCampIntegrationLicense;
            // Names compare case-sensitively, so two licences whose names differ only in case are
            // not equal.
            return oOther != null && oOther.IntegrationName == IntegrationName && oOther.LicensedUsers == LicensedUsers;
        }

        public override int GetHashCode()
        {
            // The hash is built from the same two fields as Equals, with a null name hashed as
            // empty, so equal licences always hash alike.
            return (IntegrationName ?? string.Empty).GetHashCode() ^ LicensedUsers;
        }
    }
}
