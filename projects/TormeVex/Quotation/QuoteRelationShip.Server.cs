/*
 * Adds to QuoteRelationShip the child quote's name, sort position, status, integration status,
 * package count, price totals and discounts.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class QuoteRelationShip
    {
        public string ChildQuoteName { get; set; }
        public int SortOrderPosition { get; set; }
        /// <summary>
        /// These totals are decimal, while QuotePricingTotals uses double, so converting between
        /// them can round.
        /// </summary>
        public decimal TotalCustomerPrice { get; set; }
        public QuoteStatus Status { get; set; }
        public decimal TotalCustomerDiscountAmount { get; set; }
        public string IntegrationStatus { get; set; }
        public decimal TotalCustomerListPrice { get; set; }
        public decimal TotalCustomerSubTotal { get; set; }
        public int NumberOfPackages { get; set; }
        public QuoteDiscountList Discounts { get; set; }
    }
}
