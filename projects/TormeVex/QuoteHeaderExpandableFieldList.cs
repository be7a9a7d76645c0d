/*
 * A plain list of QuoteHeaderExpandableField entries with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QuoteHeaderExpandableFieldList : List<QuoteHeaderExpandableField>
    {
    }
}
