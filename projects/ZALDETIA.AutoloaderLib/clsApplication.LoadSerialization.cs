using System;
using System.Xml;

namespace ZALDETIA.AutoloaderLib
{
    public partial class clsApplication
    {
        /// <summary>
        /// Reads an "application" element as GetSerialization writes it: one child element a
        /// field, its value in the first attribute.
        /// </summary>
        public void LoadSerialization(XmlNode node)
        {
            foreach (XmlNode child in node.ChildNodes)
            {
                if (child.NodeType != XmlNodeType.Element)
                    continue;
                string value = GetAttrValue(child, 0);
                switch (child.Name)
                {
                    case "id": m_gID = new Guid(value); break;
                    case "name": m_sName = value; break;
                    case "installname": m_sInstallName = value; break;
                    case "basepath": m_sBasePath = value; break;
                    case "manifestfile": m_sManifestFile = value; break;
                    case "allusers": m_bAllUsers = Boolean.Parse(value); break;
                }
            }
        }
    }
}
