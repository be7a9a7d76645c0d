/*
 * One tax code's billing settings, held as plain properties with no logic; TaxCodeBillingList
 * collects them and TaxCodeBillingComparer orders them.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TaxCodeBilling
    {
        public bool DisplayTaxCode { get; set; }
        public int TaxCodeID { get; set; }
        /// <summary>
        /// Held as an int, not a bool like the flags beside it.
        /// </summary>
        public int Deleted { get; set; }
        public string Description { get; set; }
        public string Type { get; set; }
        public string BasisCode { get; set; }
        public string Code { get; set; }
        public bool GroupCode { get; set; }
        public bool Active { get; set; }
        public bool MustTax { get; set; }

    }
}
