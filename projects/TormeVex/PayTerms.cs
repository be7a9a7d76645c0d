/*
 * One set of payment terms: its ID, code, abbreviation, terms text and notes, a discount
 * percentage with its discount day, an invoice day, visibility, client association and a custom
 * text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PayTerms
    {
        public Guid PayTermsID { get; set; }
        public string PayTermsCode { get; set; }
        public bool AlwaysVisible { get; set; }
        public string Abbrev { get; set; }
        public string Terms { get; set; }
        public string Notes { get; set; }
        public float DiscountPct { get; set; }
        public int DiscountDay { get; set; }
        public int InvoiceDay { get; set; }
        public bool IsClientAssociated { get; set; }
        public string PayTermsCustom { get; set; }

    }
}
