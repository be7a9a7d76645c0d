/*
 * Holds one two-step company attached to a client: address, integration IDs, markup settings and
 * limits, and its discounts. Markup amounts and percentages are decimals, so they do not mix with
 * ClientData's float limits without conversion.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class TwoStepCompanyData
    {
        /// <summary>
        /// Null on a new instance; assign a list before adding discounts.
        /// </summary>
        public TwoStepCompanyDiscountList Discounts { get; set; }
        public Guid CompanyID { get; set; }
        public Guid ClientID { get; set; }
        public string CompanyName { get; set; }
        public string CompanyAddress1 { get; set; }
        public string CompanyAddress2 { get; set; }
        public string CompanyAddress3 { get; set; }
        public string CompanyCity { get; set; }
        public string CompanyState { get; set; }
        public string CompanyFax { get; set; }
        public string CompanyPhone { get; set; }
        public string CompanyZip { get; set; }
        public string CompanyEmail { get; set; }
        public string CompanyIntegrationID { get; set; }
        public string CompanyIntegrationID2 { get; set; }
        public string CompanyCountry { get; set; }
        /// <summary>
        /// Defaults to Unknown, the first enum member (0).
        /// </summary>
        public TwoStepCompanyMarkupTypes MarkupType { get; set; }
        /// <summary>
        /// Defaults to ProductPrice, the first enum member (0).
        /// </summary>
        public TwoStepCompanyMarkupPriceTypes MarkupPriceType { get; set; }
        public decimal PresetMarkupAmount { get; set; }
        public decimal PresetMarkupPercentage { get; set; }
        public decimal MinMarkupAmount { get; set; }
        public decimal MinMarkupPercentage { get; set; }
        public decimal MaxMarkupAmount { get; set; }
        public decimal MaxMarkupPercentage { get; set; }
        public decimal TwoStepMarkupAmt { get; set; }
        public decimal TwoStepMarkupPct { get; set; }
        /// <summary>
        /// An int, as in ClientData, with no enum applied here.
        /// </summary>
        public int OrderAckType { get; set; }

    }
}
