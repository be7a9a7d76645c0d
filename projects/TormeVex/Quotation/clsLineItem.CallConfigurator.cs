using System.Xml.Linq;

namespace TormeVex.Quotation
{
    public partial class clsLineItem
    {
        /// <summary>The catalog kind of the line's item (for example "Pre-Finishing").</summary>
        public string CatalogItemType { get; set; }

        /// <summary>The part costs the BOM gave this line.</summary>
        public TormeVex.Inventory.MultiLevelBOMFlatList CostInformation { get; set; }

        /// <summary>The error the line item control shows for this line.</summary>
        public string LineItemControlErrorMessage { get; set; }

        /// <summary>Whether the configurator is to update this line (and its price) when it is saved.</summary>
        public bool UpdateLine { get; set; }

        /// <summary>Whether the line is made of sub-lines (a unit or a composite).</summary>
        public bool HasUnitOrCompositeLines()
        {
            return LineItems.Count > 0;
        }

        /// <summary>The line as the &lt;LineItem&gt; element its line item master writes for it.</summary>
        public string GetSerialization()
        {
            clsLineItemMaster holder = new clsLineItemMaster();
            holder.LineItems.Add(this);
            return XElement.Parse(holder.GetSerialization()).Element("LineItem").ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>Reads what GetSerialization wrote into this line.</summary>
        public void LoadSerialization(string serialization)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(serialization);
            LineItems.Clear();
            clsLineItemMaster.ReadLineItem(doc.DocumentElement, this);
        }
    }
}
