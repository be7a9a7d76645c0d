using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteExistingData
    {
        public Guid QuoteID { get; }

        public QuoteExistingData(Guid quoteID)
        {
            QuoteID = quoteID;
        }

        public DateTime NewQuoteLastModified { get; set; }
        public bool QuoteExists { get; set; }
        public bool QuoteSeemsLikeStub { get; set; }
        public DateTime ExistingQuoteLastModified { get; set; }
        public string QuoteNumber { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public byte[] HistoryXMLComp { get; set; }
        public DateTime ServerTime { get; set; }
        public DateTime CreationDate { get; set; }

    }
}
