using System.Xml;

namespace TormeVex
{
    /// <summary>
    /// Merges two security XMLs (a root with one element per setting): the result holds every setting
    /// of both, the second one's where both have it, so a user's own settings override its group's.
    /// </summary>
    public class XMLMerger
    {
        private readonly string m_sBaseXML;
        private readonly string m_sOverrideXML;

        public XMLMerger(string baseXML, string overrideXML)
        {
            m_sBaseXML = baseXML;
            m_sOverrideXML = overrideXML;
        }

        public string MergeXML()
        {
            // ZALDETIA.RemoteDataAccessSQL hands a null or empty XML for a client it did not read (no client, no parent client): it adds no setting.
            if (string.IsNullOrEmpty(m_sOverrideXML))
                return m_sBaseXML;
            if (string.IsNullOrEmpty(m_sBaseXML))
                return m_sOverrideXML;
            XmlDocument result = new XmlDocument();
            result.XmlResolver = null;
            result.LoadXml(m_sBaseXML);
            XmlDocument overrides = new XmlDocument();
            overrides.XmlResolver = null;
            overrides.LoadXml(m_sOverrideXML);
            foreach (XmlNode setting in overrides.DocumentElement.ChildNodes)
            {
                if (setting.NodeType != XmlNodeType.Element)
                {
                    continue;
                }
                XmlNode imported = result.ImportNode(setting, true);
                XmlNode existing = result.DocumentElement.SelectSingleNode(setting.Name);
                if (existing != null)
                {
                    result.DocumentElement.ReplaceChild(imported, existing);
                }
                else
                {
                    result.DocumentElement.AppendChild(imported);
                }
            }
            return result.OuterXml;
        }
    }
}
