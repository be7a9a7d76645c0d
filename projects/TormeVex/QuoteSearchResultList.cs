/*
 * A plain list of QuoteSearchResult entries with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QuoteSearchResultList : List<QuoteSearchResult>
    {
    }
}
