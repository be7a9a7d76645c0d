/*
 * A line's tablet details: brand, product category and type codes with their text, opening
 * condition code and text, location, item name, line number, and the IDs of its quote line option
 * and group.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class TouchQuoteLineItemMasterTabletInformation
    {
        public int ManufacturerBrandID { get; set; }
        public int ZALRINEXProductCategory { get; set; }
        public int ZALRINEXProductType { get; set; }
        public int OpeningCondition { get; set; }
        public string Location { get; set; }
        public Guid QuoteLineOptionID { get; set; }
        public Guid QuoteLineGroupID { get; set; }
        public string OpeningConditionText { get; set; }
        public string ZALRINEXProductTypeText { get; set; }
        public string ItemName { get; set; }
        public int LineNumber { get; set; }


    }
}
