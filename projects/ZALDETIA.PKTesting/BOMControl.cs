using System.Windows.Forms;
using System.Xml;

namespace ZALDETIA.PKTesting
{
    /// <summary>
    /// Shows one zipped BOM result as a tree: each group or multi-level BOM under the top level, its
    /// elements below it, an element's attributes and text on its node. Override entries are shown
    /// only while ShowOverride is set.
    /// </summary>
    public class BOMControl : UserControl
    {
        private readonly TreeView treeBom;

        public BOMControl()
        {
            this.treeBom = new TreeView();
            this.treeBom.Name = "treeBom";
            this.treeBom.Dock = DockStyle.Fill;
            this.Controls.Add(this.treeBom);
            this.ShowOverride = true;
        }

        public bool ShowOverride { get; set; }

        /// <summary>Shows the BOM; editable lets the user rename its nodes.</summary>
        public void LoadData(byte[] data, bool editable)
        {
            this.treeBom.BeginUpdate();
            this.treeBom.Nodes.Clear();
            this.treeBom.LabelEdit = editable;
            if (data != null && data.Length != 0)
            {
                string bom = BomHelpers.IsMultiLevelBom(data)
                    ? BomHelpers.GetBomString(BomHelpers.LoadBomList(data))
                    : BomHelpers.GetBomString(BomHelpers.LoadFlatBomList(data));
                if (bom.Length > 0)
                {
                    XmlDocument doc = new XmlDocument();
                    doc.LoadXml(bom);
                    AddNodes(this.treeBom.Nodes, doc.DocumentElement);
                }
            }
            this.treeBom.EndUpdate();
        }

        private void AddNodes(TreeNodeCollection nodes, XmlNode parent)
        {
            foreach (XmlNode child in parent.ChildNodes)
            {
                if (child.NodeType != XmlNodeType.Element || (!ShowOverride && child.Name.Contains("Override")))
                {
                    continue;
                }
                string text = child.Name;
                foreach (XmlAttribute attribute in child.Attributes)
                {
                    if (ShowOverride || !attribute.Name.Contains("Override"))
                    {
                        text += " " + attribute.Name + "=" + attribute.Value;
                    }
                }
                if (child.ChildNodes.Count == 1 && child.FirstChild.NodeType == XmlNodeType.Text)
                {
                    text += ": " + child.InnerText;
                }
                AddNodes(nodes.Add(text).Nodes, child);
            }
        }
    }
}
