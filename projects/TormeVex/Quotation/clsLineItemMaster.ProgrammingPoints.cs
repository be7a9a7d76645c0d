using System;
using System.Xml;
using WeltaRia.WebCommon;

namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>
        /// Takes the lead times the configurator worked out from its answer, the line's serialization
        /// (LineItemMaster's LeadTime and PurchasingLeadTime, and each LineItem's by ID).
        /// </summary>
        public void UpdateLeadTimesFromXml(string xml, QuoteHashCodeTypeVersion hashCodeTypeVersion)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            XmlElement master = doc.DocumentElement;
            LeadTime = XmlConvert.ToInt32(master.GetAttribute("LeadTime"));
            PurchasingLeadTime = XmlConvert.ToInt32(master.GetAttribute("PurchasingLeadTime"));
            foreach (XmlElement element in master.SelectNodes(".//LineItem"))
            {
                clsLineItem item = GetLineItem(new Guid(element.GetAttribute("ID")));
                if (item != null)
                {
                    item.LeadTime = XmlConvert.ToInt32(element.GetAttribute("LeadTime"));
                    item.PurchasingLeadTime = XmlConvert.ToInt32(element.GetAttribute("PurchasingLeadTime"));
                }
            }
        }
    }
}
