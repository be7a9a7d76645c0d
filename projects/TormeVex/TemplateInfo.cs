using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TemplateInfo
    {
        public List<Quotation.clsLineItem> LineItems { get; set; } = new List<Quotation.clsLineItem>();

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public List<TormeVex.TemplateInfo> Options { get; set; }
        public static string CompareTemplatesByQuoteName { get; set; }

        public clsTemplate Template { get; set; }
        public string QuoteName { get; set; }

    }
}
