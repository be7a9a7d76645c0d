/*
 * One row of a quote search: the quote's identifiers, statuses, dates, and client and user names,
 * along with its shipping info and dealer vendors.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteSearchResult
    {
        /// <summary>
        /// clientinfo and DealerVendors start as new, empty objects, so they are not null on a new
        /// result unless reassigned.
        /// </summary>
        public ClientsStruct clientinfo { get; set; } = new ClientsStruct();
        public List<Quotation.LineItemMasterDealerVendor> DealerVendors { get; set; } = new List<Quotation.LineItemMasterDealerVendor>();
        /// <summary>The names of the quote's vendors that are not on this server, comma separated.</summary>
        public string NonFENMEROVendorNames { get; set; }


        public CustomQuoteStatus CustomQuoteStatusValue { get; set; }


        /// <summary>
        /// Lot, Block and Model are plain strings, and nothing here links them to
        /// quoteShippingInfo.Lot.
        /// </summary>
        public string Lot { get; set; }
        public string Block { get; set; }
        public string Model { get; set; }

        public Guid QuotationID { get; set; }
        public string QuoteNumber { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }
        public string PONumber { get; set; }
        public string DealerPONumber { get; set; }
        /// <summary>
        /// Status and ManufacturingStatus come from two different enums, Quotation.QuoteStatus and
        /// Scheduling.ScheduledStatus, and are kept separate.
        /// </summary>
        public Quotation.QuoteStatus Status { get; set; }
        public Scheduling.ScheduledStatus ManufacturingStatus { get; set; }
        public string ProjectName { get; set; }
        public string QuotationName { get; set; }
        public string ClientIntegrationID { get; set; }
        public string ClientIntegrationID2 { get; set; }
        /// <summary>
        /// Each DateTime member starts at DateTime.MinValue until it is set.
        /// </summary>
        public DateTime CreationDate { get; set; }
        /// <summary>
        /// ExtraFields and quoteShippingInfo have no initializer and start null, unlike clientinfo
        /// and DealerVendors.
        /// </summary>
        public List<string> ExtraFields { get; set; }
        public Guid ClientID { get; set; }
        public Quotation.PersonalInfoTag PIT { get; set; }
        public string SalesRepCode { get; set; }
        /// <summary>
        /// WorkflowQueueStatus is a plain int, not an enum.
        /// </summary>
        public int WorkflowQueueStatus { get; set; }
        public DateTime SiteMeasurementDate { get; set; }
        public DateTime FollowUpDate { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public QuoteShippingInfo quoteShippingInfo { get; set; }
        public DateTime FirstOrderDate { get; set; }
        public Quotation.ChildQuoteTypes ChildType { get; set; }
        public string ClientName { get; set; }
        public string UserName { get; set; }
        public string CustomerEventNumber { get; set; }
        public string OpportunityID { get; set; }

    }
}
