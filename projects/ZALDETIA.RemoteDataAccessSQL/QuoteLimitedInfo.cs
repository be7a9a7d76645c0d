using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class QuoteLimitedInfo
    {
        public TormeVex.Quotation.QuoteStatus Status { get; set; }
        public Guid QuoteID { get; set; }
        public string QuoteName { get; set; }
        public string ProjectName { get; set; }
        public string QuoteNumber { get; set; }
        public TormeVex.Quotation.QuoteErrors QuoteError { get; set; }
        public TormeVex.Quotation.QuoteFlags QuoteFlag { get; set; }
        public bool HasNoManufacturerLines { get; set; }
        public DateTime EarliestLRD { get; set; }
        public bool ReadOnly { get; set; }
        public TormeVex.Quotation.ChildQuoteTypes ChildType { get; set; }
        public bool Invoiced { get; set; }
        public bool HasChildQuotes { get; set; }
        public TormeVex.Quotation.QuoteLocations Location { get; set; }
        public TormeVex.Scheduling.ScheduledStatus ManufacturingStatus { get; set; }
        public double TotalDealerPrice { get; set; }
        public double TotalTwoStepPrice { get; set; }
        public double TotalCustomerPrice { get; set; }
        public DateTime CreationDate { get; set; }
        public string PONumber { get; set; }
        public TormeVex.Quotation.QuoteTypes QuoteType { get; set; }
        public QuoteLimitedInfoList Children { get; set; }
        public bool HasLinesThatHaveNotBeenOrdered { get; set; }
        public bool AllLinesPastLRD { get; set; }
        public string OpportunityID { get; set; }

    }
}
