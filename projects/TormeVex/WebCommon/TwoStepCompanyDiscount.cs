/*
 * One named discount of a two-step company, with its percentage as a decimal.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class TwoStepCompanyDiscount
    {
        public Guid DiscountID { get; set; }
        public decimal DiscountPercentage { get; set; }
        public string DiscountName { get; set; }

    }
}
