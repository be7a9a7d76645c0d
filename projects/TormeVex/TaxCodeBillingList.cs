/*
 * A plain List of TaxCodeBilling, adding no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TaxCodeBillingList : List<TaxCodeBilling>
    {
    }
}
