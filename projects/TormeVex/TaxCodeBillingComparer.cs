/*
 * Compares two tax code billings by the ordinal, case-sensitive order of their ToString text.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class TaxCodeBillingComparer : IComparer<TaxCodeBilling>
    {
        public int Compare(TaxCodeBilling x, TaxCodeBilling y)
        {
            return string.Compare(x.ToString(), y.ToString(), StringComparison.Ordinal);
        }

    }
}
