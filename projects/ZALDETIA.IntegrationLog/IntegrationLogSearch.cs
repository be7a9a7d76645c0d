/*
 * Holds the criteria for a log search; when left unset, the dates are DateTime.MinValue, the
 * numbers are zero and the type filter is ALL.
 */
using System;
using System.Collections.Generic;
namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSearch
    {
        public IntegrationLogTypeSearch IntegrationLogType { get; set; }
        public string Message { get; set; }
        public string QuoteNumber { get; set; }

        public DateTime CreationDateEnd { get; set; }
        public DateTime CreationDateStart { get; set; }
        public int Source { get; set; }
        public int IntegrationIDINT { get; set; }
        public int IntegrationIDINT2 { get; set; }

    }
}
