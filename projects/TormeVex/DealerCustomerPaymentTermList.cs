/*
 * Adds no members; it is a named List of payment terms.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class DealerCustomerPaymentTermList : List<DealerCustomerPaymentTerm>
    {
    }
}
