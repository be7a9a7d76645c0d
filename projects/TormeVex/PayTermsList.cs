/*
 * A plain list of payment terms that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PayTermsList : List<PayTerms>
    {
    }
}
