// Written from its callers (formNewClient's configurator name/value and tree tag buttons), in no
// part. The XML is the user's security XML's blocks as the client form keeps them and
// clsUser.UpdateUserSecurityForConfigurator and the data access's hidden tree reading read them.
using System.Windows.Forms;
using System.Xml;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Edits name/value pairs in one block of the client's security XML: with configuratorNameValues
    /// the ConfiguratorNameValues block (ConfiguratorNameValue elements of Name and Value), else the
    /// tree tags of the ParadigmPlus configurator in the Configurators block (Tree/TreeTags, each of
    /// Name and Value; the block's other contents are kept).
    /// </summary>
    public class FormNameValueContainer : Form
    {
        private const string TreeConfigurator = "ParadigmPlus";
        private readonly XmlDocument m_oDocument = new XmlDocument { XmlResolver = null };
        private readonly bool m_bConfiguratorNameValues;
        private DataGridView gridNameValues;

        public FormNameValueContainer(string xml, bool configuratorNameValues)
        {
            m_bConfiguratorNameValues = configuratorNameValues;
            InitializeComponent();
            m_oDocument.LoadXml(string.IsNullOrEmpty(xml) ? (configuratorNameValues ? "<ConfiguratorNameValues />" : "<Configurators />") : xml);
            XmlElement values = ValuesNode(false);
            if (values != null)
            {
                foreach (XmlNode pair in values.ChildNodes)
                {
                    gridNameValues.Rows.Add(pair["Name"]?.InnerText, pair["Value"]?.InnerText);
                }
            }
        }

        public string GetConfiguratorNameValueXML()
        {
            return Write("ConfiguratorNameValue");
        }

        public string GetTreeTagsXML()
        {
            return Write("TreeTag");
        }

        /// <summary>The element holding the pairs (ConfiguratorNameValues, or the configurator's Tree/TreeTags), made where asked and missing.</summary>
        private XmlElement ValuesNode(bool create)
        {
            XmlElement root = m_oDocument.DocumentElement;
            if (m_bConfiguratorNameValues)
            {
                return root;
            }
            XmlElement configurator = null;
            foreach (XmlNode node in root.ChildNodes)
            {
                if (node.Attributes != null && node.Attributes.Count > 0 && node.Attributes[0].Value == TreeConfigurator)
                {
                    configurator = (XmlElement)node;
                    break;
                }
            }
            if (configurator == null && create)
            {
                configurator = (XmlElement)root.AppendChild(m_oDocument.CreateElement("Configurator"));
                configurator.SetAttribute("Name", TreeConfigurator);
            }
            XmlElement tree = configurator?["Tree"];
            if (tree == null && create)
            {
                tree = (XmlElement)configurator.AppendChild(m_oDocument.CreateElement("Tree"));
            }
            XmlElement tags = tree?["TreeTags"];
            if (tags == null && create)
            {
                tags = (XmlElement)tree.AppendChild(m_oDocument.CreateElement("TreeTags"));
            }
            return tags;
        }

        /// <summary>Writes the grid's rows (those with a name) as the block's pairs and returns the whole block.</summary>
        private string Write(string pairName)
        {
            XmlElement values = ValuesNode(true);
            values.RemoveAll();
            foreach (DataGridViewRow row in gridNameValues.Rows)
            {
                string name = row.Cells[0].Value as string;
                if (!row.IsNewRow && !string.IsNullOrEmpty(name))
                {
                    XmlElement pair = (XmlElement)values.AppendChild(m_oDocument.CreateElement(pairName));
                    pair.AppendChild(m_oDocument.CreateElement("Name")).InnerText = name;
                    pair.AppendChild(m_oDocument.CreateElement("Value")).InnerText = row.Cells[1].Value as string ?? string.Empty;
                }
            }
            return m_oDocument.DocumentElement.OuterXml;
        }

        private void InitializeComponent()
        {
            TableLayoutPanel table = DialogLayout.Begin(this, m_bConfiguratorNameValues ? "Configurator Name/Values" : "Tree Tags", null, 440, 320,
                DialogLayout.Button("butOK", "OK", DialogResult.OK), DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            gridNameValues = DialogLayout.Row(table, "", new DataGridView { Name = "gridNameValues", AllowUserToAddRows = true, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill }, true);
            gridNameValues.Columns.Add("colName", "Name");
            gridNameValues.Columns.Add("colValue", "Value");
        }
    }
}
