/*
 * Records what one save learns about a quote already on the server: whether it exists, its stamps,
 * number and history bytes. It also holds the server time, which becomes the new last-modified
 * stamp.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteExistingData
    {
        public Guid QuoteID { get; }

        /// <summary>
        /// QuoteID can only be set here and cannot change afterwards.
        /// </summary>
        public QuoteExistingData(Guid quoteID)
        {
            QuoteID = quoteID;
        }

        /// <summary>This save's last-modified stamp, renewed on each save: the server's time of it (ServerTime).</summary>
        public DateTime NewQuoteLastModified { get { return ServerTime; } }
        public bool QuoteExists { get; set; }
        public bool QuoteSeemsLikeStub { get; set; }
        public DateTime ExistingQuoteLastModified { get; set; }
        public string QuoteNumber { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public byte[] HistoryXMLComp { get; set; }
        /// <summary>
        /// NewQuoteLastModified returns this value, so set it before reading that property.
        /// </summary>
        public DateTime ServerTime { get; set; }
        public DateTime CreationDate { get; set; }

    }
}
