/*
 * A template's line item, tied to its quote by TemplateQuoteID and kept in TemplateInfo.LineItems;
 * data only.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TemplateLineItemInfo
    {
        public Guid TemplateLineItemMasterID { get; set; }
        public Guid TemplateLineItemID { get; set; }
        /// <summary>
        /// Text, so line numbers compare as strings.
        /// </summary>
        public string LineNumber { get; set; }
        public double Quantity { get; set; }
        public string Description { get; set; }
        public bool ContractAdjustment { get; set; }
        public float RetentionPct { get; set; }
        public Guid TemplateQuoteID { get; set; }


    }
}
