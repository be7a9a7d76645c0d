/*
 * Holds one integration log entry: its type, creation time, transaction number, message, source
 * number, quote GUID and its own ID, all settable.
 */
using System;
using System.Collections.Generic;
namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLog
    {
        public IntegrationLogType IntegrationLogType { get; set; }


        public DateTime CreationDate { get; set; }
        public int TransactionID { get; set; }
        public string Message { get; set; }
        public int Source { get; set; }
        public Guid QuoteID { get; set; }
        public int ID { get; set; }

    }
}
