using System;
using System.Collections.Generic;
using System.Xml;

namespace TormeVex.Quotation
{
    /// <summary>A quote line: the master, the line items and sub-lines under it, and its drawings.</summary>
    public class clsLineItemMaster
    {
        public Guid LineItemMasterID { get; set; } = Guid.NewGuid();

        public string LineItemMasterName { get; set; }
        public int Number { get; set; }
        public string Description { get; set; }
        public string Room { get; set; }
        public float Quantity { get; set; }
        public bool QuantityCanHaveDecimal { get; set; }
        public int LeadTime { get; set; }
        public int PurchasingLeadTime { get; set; }
        public Guid ConfiguratorID { get; set; }
        public Guid ConfiguratorVersion { get; set; }
        public string UnitConfiguration { get; set; }
        public string HashCode { get; set; }
        public string HashCodeNoLineNumbers { get; set; }
        public string HashCodeLineItemNumbers { get; set; }

        public List<clsLineItem> LineItems { get; } = new List<clsLineItem>();

        public List<clsLineItemMaster> LineItemMasters { get; } = new List<clsLineItemMaster>();

        /// <summary>The names of the drawing files of this line.</summary>
        public List<string> DrawingFileNames { get; } = new List<string>();

        public int LineItemCount()
        {
            return LineItems.Count;
        }

        /// <summary>The line item with this ID, or null when the line has none.</summary>
        public clsLineItem GetLineItem(Guid lineItemID)
        {
            return LineItems.Find(item => item.LineItemID == lineItemID);
        }

        /// <summary>&lt;LineItemMaster ID=".." LineItems="n"&gt; with a &lt;Drawing Name=".."/&gt; per drawing and nested sub-lines.</summary>
        public string GetSerialization()
        {
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(Write(doc));
            return doc.OuterXml;
        }

        private XmlElement Write(XmlDocument doc)
        {
            XmlElement master = doc.CreateElement("LineItemMaster");
            master.SetAttribute("ID", LineItemMasterID.ToString());
            master.SetAttribute("LineItems", LineItems.Count.ToString());
            foreach (string drawing in DrawingFileNames)
            {
                XmlElement element = doc.CreateElement("Drawing");
                element.SetAttribute("Name", drawing);
                master.AppendChild(element);
            }
            foreach (clsLineItemMaster sub in LineItemMasters)
            {
                master.AppendChild(sub.Write(doc));
            }
            return master;
        }

        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            Read(doc.DocumentElement);
        }

        private void Read(XmlElement master)
        {
            LineItemMasterID = new Guid(master.GetAttribute("ID"));
            LineItems.Clear();
            for (int i = int.Parse(master.GetAttribute("LineItems")); i > 0; i--)
            {
                LineItems.Add(new clsLineItem());
            }
            DrawingFileNames.Clear();
            LineItemMasters.Clear();
            foreach (XmlElement child in master.ChildNodes)
            {
                if (child.Name == "Drawing")
                {
                    DrawingFileNames.Add(child.GetAttribute("Name"));
                }
                else if (child.Name == "LineItemMaster")
                {
                    clsLineItemMaster sub = new clsLineItemMaster();
                    sub.Read(child);
                    LineItemMasters.Add(sub);
                }
            }
        }
    }
}
