/*
 * One audit row of server processing for a quote: an action code, a message, when it was
 * processed, the thread, and the time in queue.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ServerProcessingAudit
    {
        public int Action { get; set; }
        public string Message { get; set; }
        public DateTime ProcessDate { get; set; }
        public Guid QuoteID { get; set; }
        public Guid ID { get; set; }
        public string QuoteNumber { get; set; }
        public int ThreadID { get; set; }
        public int TimeInQueue { get; set; }

    }
}
