/*
 * Line item details for warranty lines: line numbers, item IDs, description, series, category, two
 * extra fields and a reorder flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWarrantyLineItemInfo
    {
        public int LineNumber { get; set; }
        public Guid LineItemID { get; set; }
        /// <summary>
        /// LIMItemID and LIMLineNumber are ints kept apart from LineNumber and from the Guid IDs.
        /// </summary>
        public int LIMItemID { get; set; }
        public int LIMLineNumber { get; set; }
        public string Description { get; set; }
        public string Series { get; set; }
        public string Category1 { get; set; }
        public string ExtraField7 { get; set; }
        public string ExtraField8 { get; set; }
        public Guid LineItemMasterID { get; set; }
        public bool ReorderFlag { get; set; }

    }
}
