using System.Collections.Generic;

namespace TormeVex.ConfiguratorAndEditor
{
    /// <summary>The tags of product tree nodes that the user's security hides.</summary>
    public partial class TreeTagList : System.Collections.Generic.List<TreeTag>
    {

        /// <summary>Reads the tags of a tree node's tag text: XML whose children each hold a Name and a Value.</summary>
        public void LoadSerialization(string xml)
        {
            Clear();
            if (string.IsNullOrWhiteSpace(xml))
            {
                return;
            }
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(xml);
            foreach (System.Xml.XmlNode node in doc.DocumentElement.ChildNodes)
            {
                System.Xml.XmlNode name = node.SelectSingleNode("Name");
                System.Xml.XmlNode value = node.SelectSingleNode("Value");
                if (name != null && value != null)
                {
                    Add(new TreeTag { Name = name.InnerText, Value = value.InnerText });
                }
            }
        }
    }
}
