using System;
using System.Xml;

namespace ZALDETIA.User
{
    /// <summary>
    /// The logged-in user. Its rights are the merged security XML of its group, client and own
    /// settings: a ZALDETIASecurity root with one element per setting, e.g. &lt;ManageUsers value="1" /&gt;.
    /// </summary>
    public partial class clsUser
    {
        private string m_sSecurityXML = "<ZALDETIASecurity />";
        private ZALDETIA.ApplicationPrefs.ApplicationPrefs m_oApplicationPreferences = new ZALDETIA.ApplicationPrefs.ApplicationPrefs();

        public ZALDETIA.ApplicationPrefs.ApplicationPrefs ApplicationPreferences
        {
            get { return m_oApplicationPreferences; }
        }

        /// <summary>True for the manufacturer's own users, who see internal items.</summary>
        public bool Manufacturer { get; set; }

        /// <summary>The user's ID: the holder of the quote locks it takes and the author of its history entries.</summary>
        public Guid UserID { get; set; }

        /// <summary>
        /// Loads the user from its serialization: a &lt;User&gt; element whose children are the
        /// user's fields (&lt;UserID&gt;, &lt;UserName&gt;, &lt;Manufacturer&gt;True&lt;/Manufacturer&gt;, &lt;LocalMode&gt;, &lt;SecurityXML&gt; with the rights
        /// XML as text, &lt;ConfiguratorSecurityXML&gt; with the configurator's name/values, which a brand's data access reads); fields that are absent keep their values.
        /// </summary>
        public void LoadSerialization(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(xml);
            foreach (XmlNode field in doc.DocumentElement.ChildNodes)
            {
                switch (field.Name)
                {
                    case "UserID":
                        UserID = new Guid(field.InnerText);
                        break;
                    case "Manufacturer":
                        Manufacturer = Convert.ToBoolean(field.InnerText);
                        break;
                    case "UserName":
                        UserName = field.InnerText;
                        break;
                    case "SecurityXML":
                        SecurityXML = field.InnerText;
                        break;
                    case "ConfiguratorSecurityXML":
                        ConfiguratorSecurityXML = field.InnerText;
                        break;
                    case "LocalMode":
                        LocalMode = Convert.ToBoolean(field.InnerText);
                        break;
                }
            }
        }

        public string SecurityXML
        {
            get { return m_sSecurityXML; }
            set { m_sSecurityXML = value; }
        }

        /// <summary>
        /// True when the security XML holds the named setting with a non-zero value (its value
        /// attribute, else its first); a setting that is absent, "0", or has no readable value is not granted.
        /// </summary>
        public bool ValidateSecurity(string securitySetting)
        {
            if (string.IsNullOrEmpty(m_sSecurityXML))
            {
                return false;
            }
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(m_sSecurityXML);
            foreach (XmlNode childNode in xmlDoc.DocumentElement.ChildNodes)
            {
                if (childNode.Name == securitySetting)
                {
                    try
                    {
                        return Convert.ToBoolean(Convert.ToInt16((childNode.Attributes["value"] ?? childNode.Attributes[0]).Value));
                    }
                    catch
                    {
                        return false;
                    }
                }
            }
            return false;
        }

        public string UserName { get; set; }

        /// <summary>The user's name, as a list or box shows the user (WeltaRia.PKTestHarness's user box sets no display member).</summary>
        public override string ToString() { return UserName; }

        /// <summary>The user's full name, as the documents the user signs show it.</summary>
        public string UserFullName { get; set; }

        /// <summary>The context the user works in; the data access sends it with its queries.</summary>
        public TormeVex.UserContexts UserContext { get; set; }

        public string Password { get; set; }

        /// <summary>
        /// True when the setting is granted for the dealer vendor: the setting's element whose VendorID
        /// attribute is the vendor, else the setting as ValidateSecurity(string) reads it.
        /// </summary>
        public bool ValidateSecurity(string securitySetting, int vendorID)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(m_sSecurityXML);
            foreach (XmlElement element in xmlDoc.DocumentElement.SelectNodes(securitySetting + "[@VendorID]"))
            {
                if (element.GetAttribute("VendorID") == vendorID.ToString())
                {
                    return element.GetAttribute("value") != "0" && element.GetAttribute("value") != string.Empty;
                }
            }
            return ValidateSecurity(securitySetting);
        }
    }
}
