// Stand-in for the report designer library's XML data source (no package serves it): called members only.
using System.Xml;

namespace DataDynamics.ActiveReports.DataSources
{
    /// <summary>
    /// Reads the XML file at FileURL; the current record is the first node that RecordsetPattern
    /// selects (the document when no pattern is set), and Field evaluates XPath against it.
    /// </summary>
    public class XMLDataSource
    {
        private XmlNode record;
        private string loaded;

        public string FileURL { get; set; }
        public string RecordsetPattern { get; set; }

        private XmlNode Record
        {
            get
            {
                string key = FileURL + "|" + RecordsetPattern;
                if (record == null || loaded != key)
                {
                    XmlDocument doc = new XmlDocument();
                    doc.XmlResolver = null;
                    doc.Load(FileURL);
                    record = string.IsNullOrEmpty(RecordsetPattern) ? doc : doc.SelectSingleNode(RecordsetPattern);
                    loaded = key;
                }
                return record;
            }
        }

        /// <summary>Every record: the nodes RecordsetPattern selects (the document alone when none is set).</summary>
        internal XmlNodeList Records()
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(FileURL);
            return doc.SelectNodes(string.IsNullOrEmpty(RecordsetPattern) ? "/" : RecordsetPattern);
        }

        /// <summary>The nodes the XPath selects when asList, else the text of the first one (null when none).</summary>
        public object Field(string xPath, bool asList)
        {
            if (asList)
                return Record.SelectNodes(xPath);
            XmlNode node = Record.SelectSingleNode(xPath);
            return node == null ? null : (object)node.InnerText;
        }
    }
}
