/*
 * Billing details of a quote, added to the address fields inherited from Quotation.AddressInfo.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteBillingInfo : Quotation.AddressInfo
    {

        /// <summary>
        /// This is a plain settable flag and is not worked out from the fields below.
        /// </summary>
        public bool HasBillingInfo { get; set; }

        public string CustomField1 { get; set; }
        public string CustomField2 { get; set; }
        public string CustomField3 { get; set; }
        public bool AddressOverride { get; set; }
        public string Instructions { get; set; }
        public string IntegrationID { get; set; }

    }
}
