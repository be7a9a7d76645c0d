/*
 * A template quote with its line items and nested option templates; LoadSerialization fills this
 * object from XML through ModelData, and CompareTemplatesByQuoteName fits List.Sort's Comparison
 * delegate.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TemplateInfo
    {
        public List<TemplateLineItemInfo> LineItems { get; set; } = new List<TemplateLineItemInfo>();

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public List<TormeVex.TemplateInfo> Options { get; set; } = new List<TormeVex.TemplateInfo>();
        /// <summary>Orders templates by the name of their quote.</summary>
        public static int CompareTemplatesByQuoteName(TemplateInfo x, TemplateInfo y)
        {
            // A null QuoteName sorts before any name, and two nulls compare equal.
            return string.Compare(x.QuoteName, y.QuoteName, StringComparison.CurrentCulture);
        }

        public Quotation.Quote Template { get; set; } = new Quotation.Quote();
        public string QuoteName { get; set; }

    }
}
