/*
 * Holds a client's quote header defaults, such as installation, retention billing timespan, held
 * item delivery method, sales rep and shipping method, plus the option lists a header can choose
 * from.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class BaseQuoteHeaderAvailableData
    {
        public int ClientInstallation { get; set; }
        public int ClientRetentionBillDateTimespan { get; set; }
        public HeldItemDeliveryMethods ClientHeldItemDeliveryMethod { get; set; }
        public Guid ClientDefaultSalesRepID { get; set; }
        public Guid ClientShippingAddressDefaultShippingMethodID { get; set; }
        /// <summary>
        /// The option lists have no initializer, so each stays null until the data access assigns
        /// it.
        /// </summary>
        public BusinessSegmentList BusinessSegments { get; set; }
        public OrderTypeList OrderTypes { get; set; }
        public ShippingBranchList ShippingBranches { get; set; }
        public ShippingMethodList ShippingMethods { get; set; }
        public ShippingZoneList ShippingZones { get; set; }
        public QuoteHeaderExpandableFieldList QuoteHeaderExpandableFields { get; set; }
        public PromotionList Promotions { get; set; }
        public SalesRepList SalesReps { get; set; }
        public PayTermsList PayTerms { get; set; }
    }
}
