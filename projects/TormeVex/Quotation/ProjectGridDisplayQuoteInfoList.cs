using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public class ProjectGridDisplayQuoteInfoList : List<ProjectGridDisplayQuoteInfo>
    {
        public bool ContainsQuote(Guid quoteID)
        {
            return Exists(q => q.QuoteID == quoteID);
        }

    }
}
