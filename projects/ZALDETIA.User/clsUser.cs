using System;
using System.Xml;

namespace ZALDETIA.User
{
    /// <summary>
    /// The logged-in user. Its rights are the merged security XML of its group, client and own
    /// settings: a ZALDETIASecurity root with one element per setting, e.g. &lt;ManageUsers value="1" /&gt;.
    /// </summary>
    public class clsUser
    {
        private string m_sSecurityXML = "<ZALDETIASecurity />";
        private ZALDETIA.ApplicationPrefs.ApplicationPrefs m_oApplicationPreferences = new ZALDETIA.ApplicationPrefs.ApplicationPrefs();

        public ZALDETIA.ApplicationPrefs.ApplicationPrefs ApplicationPreferences
        {
            get { return m_oApplicationPreferences; }
        }

        public string SecurityXML
        {
            get { return m_sSecurityXML; }
            set { m_sSecurityXML = value; }
        }

        /// <summary>
        /// True when the security XML holds the named setting with a non-zero value; a setting
        /// that is absent, "0", or has no readable value is not granted.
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
                        return Convert.ToBoolean(Convert.ToInt16(childNode.Attributes[0].Value));
                    }
                    catch
                    {
                        return false;
                    }
                }
            }
            return false;
        }
    }
}
