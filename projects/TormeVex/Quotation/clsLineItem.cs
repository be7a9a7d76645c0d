using System;
using System.Collections.Generic;
using System.Linq;

namespace TormeVex.Quotation
{
    /// <summary>A line item under a line item master, with the sub-lines under it.</summary>
    public class clsLineItem
    {
        public Guid LineItemID { get; set; } = Guid.NewGuid();
        public int Number { get; set; }
        public string Description { get; set; } = string.Empty;
        public CanceledStatus Canceled { get; set; }
        public double DealerPrice { get; set; }
        public double CustomerPrice { get; set; }
        public LineItemExtraData ExtraDataClass { get; } = new LineItemExtraData();
        public bool Backordered { get; set; }
        public ProductionStatus productionStatus { get; set; }
        public int LeadTime { get; set; }
        public int PurchasingLeadTime { get; set; }
        public clsPOLineItem POLineItem { get; set; }

        /// <summary>The user-defined fields of the line item (index 0 to 11 are used), empty until set.</summary>
        public string[] ExtraFields { get; } = Enumerable.Repeat(string.Empty, 12).ToArray();

        /// <summary>The line item's notes XML (notes/note1 .. note6), empty when it has none.</summary>
        public string LINotes { get; set; } = string.Empty;
        public bool OverrideDealerPrice { get; set; }
        public bool OverrideDealerDiscount { get; set; }
        public double Quantity { get; set; }
        public List<LineItemWarranty> Warranties { get; } = new List<LineItemWarranty>();

        public List<clsLineItem> LineItems { get; } = new List<clsLineItem>();

        public LineItemSourceType LineItemSourceType { get; set; }
        public bool QuantityCanHaveDecimal { get; set; }
        public Installable Installable { get; set; }

        /// <summary>Whether the line's custom line item control is expanded.</summary>
        public bool CustomLineItemControlVisibility { get; set; }
    }
}
