using System;
using System.Collections.Generic;
using System.Xml;

namespace TormeVex.Quotation
{
    /// <summary>A quote: its header, project, lines and attachments.</summary>
    public class clsQuotation
    {
        public Guid QuotationID { get; set; }
        public Guid ClientID { get; set; }
        public int ProjectID { get; set; } = -1;
        public string ProjectName { get; set; } = string.Empty;
        public ProjectData ProjectInfo { get; set; } = new ProjectData();

        /// <summary>Who is working on the quote.</summary>
        public PersonalInfoTag PIT { get; set; } = new PersonalInfoTag();

        public List<clsLineItemMaster> LineItemMasters { get; } = new List<clsLineItemMaster>();
        public List<QuoteAttachmentBase> QuoteAttachments { get; } = new List<QuoteAttachmentBase>();
        public QuoteRelationShipList ParentQuotes { get; set; } = new QuoteRelationShipList();
        public QuoteRelationShipList ChildQuotes { get; set; } = new QuoteRelationShipList();
        public CustomerPriceItemList CustomerPriceItems { get; set; } = new CustomerPriceItemList();

        /// <summary>Whether the lines were loaded with the quote.</summary>
        public bool LoadedLineItemMasters { get; private set; }

        public void SetLoadedLineItemMasters(bool loaded)
        {
            LoadedLineItemMasters = loaded;
        }

        public void AddLineItemMaster(clsLineItemMaster oIM)
        {
            LineItemMasters.Add(oIM);
        }

        /// <summary>&lt;Quotation ...&gt; with a &lt;LineItemMaster&gt; per line and an &lt;Attachment&gt; per attachment.</summary>
        public string GetSerialization()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement quote = doc.CreateElement("Quotation");
            doc.AppendChild(quote);
            quote.SetAttribute("QuotationID", QuotationID.ToString());
            quote.SetAttribute("ClientID", ClientID.ToString());
            quote.SetAttribute("ProjectID", ProjectID.ToString());
            quote.SetAttribute("ProjectName", ProjectName);
            foreach (clsLineItemMaster master in LineItemMasters)
            {
                XmlDocument line = new XmlDocument();
                line.LoadXml(master.GetSerialization());
                quote.AppendChild(doc.ImportNode(line.DocumentElement, true));
            }
            foreach (QuoteAttachmentBase attachment in QuoteAttachments)
            {
                XmlElement element = doc.CreateElement("Attachment");
                element.SetAttribute("ID", attachment.ID.ToString());
                element.SetAttribute("Name", attachment.Name);
                quote.AppendChild(element);
            }
            return doc.OuterXml;
        }

        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            XmlElement quote = doc.DocumentElement;
            QuotationID = new Guid(quote.GetAttribute("QuotationID"));
            ClientID = new Guid(quote.GetAttribute("ClientID"));
            ProjectID = int.Parse(quote.GetAttribute("ProjectID"));
            ProjectName = quote.GetAttribute("ProjectName");
            LineItemMasters.Clear();
            QuoteAttachments.Clear();
            foreach (XmlElement child in quote.ChildNodes)
            {
                if (child.Name == "LineItemMaster")
                {
                    clsLineItemMaster master = new clsLineItemMaster();
                    master.LoadSerialization(child.OuterXml);
                    LineItemMasters.Add(master);
                }
                else if (child.Name == "Attachment")
                {
                    QuoteAttachments.Add(new QuoteAttachmentBase { ID = new Guid(child.GetAttribute("ID")), QuoteID = QuotationID, Name = child.GetAttribute("Name") });
                }
            }
        }
    }
}
