using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The links of a quote's workflow.</summary>
    public class QuoteWFLinkList : List<QuoteWFLink>
    {
    }
}
