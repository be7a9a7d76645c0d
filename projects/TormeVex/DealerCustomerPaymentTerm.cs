/*
 * Holds one customer payment term: its code and description, when payment is due, its discount
 * rules and a prepaid flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class DealerCustomerPaymentTerm
    {
        public int PaymentTermsID { get; set; }
        public string PaymentTermCode { get; set; }
        public string PaymentTermDesc { get; set; }
        public bool StdFlag { get; set; }
        public DueTypes DueType { get; set; }
        public string DueValue { get; set; }
        public DiscountTypes DiscountType { get; set; }
        public string DiscountValue { get; set; }
        /// <summary>
        /// The discount amount has its own type and value, apart from DiscountType and
        /// DiscountValue; only this value is numeric.
        /// </summary>
        public DiscountAmountTypes DiscountAmtType { get; set; }
        public double DiscountAmtValue { get; set; }
        public bool PrePaid { get; set; }

    }
}
