using System;
using System.Xml;

namespace ZALDETIA.User
{
    /// <summary>The members the quoting client (ParadigmPlus) uses: the machine it runs on and the security its quotes adjust.</summary>
    public partial class clsUser
    {
        /// <summary>This machine's ID, as the local database keeps it.</summary>
        public Guid MachineID { get; set; }

        /// <summary>
        /// Puts the dealer vendors' settings (a security XML whose elements carry a VendorID
        /// attribute) in place of the vendor settings the user held; the user's own settings stay.
        /// </summary>
        public void SetUserSecurity(string vendorSecurityXML)
        {
            XmlDocument oSecurity = LoadSecurity(SecurityXML);
            foreach (XmlElement oVendorSetting in oSecurity.DocumentElement.SelectNodes("*[@VendorID]"))
            {
                oSecurity.DocumentElement.RemoveChild(oVendorSetting);
            }
            foreach (XmlElement oVendorSetting in LoadSecurity(vendorSecurityXML).DocumentElement.SelectNodes("*[@VendorID]"))
            {
                oSecurity.DocumentElement.AppendChild(oSecurity.ImportNode(oVendorSetting, true));
            }
            SecurityXML = oSecurity.DocumentElement.OuterXml;
        }

        /// <summary>
        /// Sets one configurator name/value of the user's configurator security: the Value of the
        /// ConfiguratorNameValue of that Name under ConfiguratorNameValues, as ZALDETIA.PKTesting's PK testing and
        /// ZALDETIA.AdministrativeUI's client form keep them; added where there is none.
        /// </summary>
        public void UpdateUserSecurityForConfigurator(string name, string value)
        {
            XmlDocument oSecurity = LoadSecurity(ConfiguratorSecurityXML);
            XmlElement oValues = oSecurity.DocumentElement["ConfiguratorNameValues"] ?? (XmlElement)oSecurity.DocumentElement.AppendChild(oSecurity.CreateElement("ConfiguratorNameValues"));
            XmlElement oSetting = null;
            foreach (XmlElement oNameValue in oValues.SelectNodes("ConfiguratorNameValue"))
            {
                if (oNameValue["Name"] != null && oNameValue["Name"].InnerText == name)
                {
                    oSetting = oNameValue;
                    break;
                }
            }
            if (oSetting == null)
            {
                oSetting = (XmlElement)oValues.AppendChild(oSecurity.CreateElement("ConfiguratorNameValue"));
                oSetting.AppendChild(oSecurity.CreateElement("Name")).InnerText = name;
            }
            (oSetting["Value"] ?? oSetting.AppendChild(oSecurity.CreateElement("Value"))).InnerText = value;
            ConfiguratorSecurityXML = oSecurity.DocumentElement.OuterXml;
        }

        /// <summary>The security XML, an empty ZALDETIASecurity element where there is none.</summary>
        private static XmlDocument LoadSecurity(string securityXML)
        {
            XmlDocument oSecurity = new XmlDocument();
            oSecurity.XmlResolver = null;
            oSecurity.LoadXml(string.IsNullOrEmpty(securityXML) ? "<ZALDETIASecurity />" : securityXML);
            return oSecurity;
        }
    }
}
