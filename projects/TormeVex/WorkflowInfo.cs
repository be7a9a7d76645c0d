/*
 * A quote's workflow summary row: the quote's ID and number, a status number, the last change
 * date, and the client's name and ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class WorkflowInfo
    {
        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; }
        public int WorkflowStatus { get; set; }
        public DateTime LastChangedDate { get; set; }
        public string ClientName { get; set; }
        public string ClientIntID { get; set; }

    }
}
