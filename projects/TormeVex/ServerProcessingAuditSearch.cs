/*
 * Criteria for an audit search: message text, a creation date range, a log type, and a cap on the
 * number of records.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ServerProcessingAuditSearch
    {
        public string Message { get; set; }

        public int MaxRecords { get; set; }
        public DateTime CreationDateEnd { get; set; }
        public DateTime CreationDateStart { get; set; }
        public int LogType { get; set; }

    }
}
