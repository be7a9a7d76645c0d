/*
 * A touch quote's header data: its type, line groups, product categories, notes, considerations
 * and dates. No member has an initializer, so its references and nullable dates start null.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class TouchQuoteInformation
    {
        public TabletQuoteType QuoteType { get; set; }
        public TouchQuoteLineGroups LineGroups { get; set; }
        public TouchQuoteProductCategories ProductCategories { get; set; }
        public DateTime? FollowupDate { get; set; }
        public string Notes { get; set; }
        public DateTime? YearBuilt { get; set; }
        public string SpecialConsiderations { get; set; }
        public SecondMeasureStatus SecondMeasureStatus { get; set; }
        public DateTime? SecondMeasureCompleteDate { get; set; }



    }
}
