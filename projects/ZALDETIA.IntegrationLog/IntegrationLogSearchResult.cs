using System;
using System.Collections.Generic;
namespace ZALDETIA.IntegrationLog
{
    /// <summary>A log entry found by a search, with its source's name and its quote's number; the entry's own values are the base class's, which the list of entries reads.</summary>
    public class IntegrationLogSearchResult : IntegrationLog
    {
        public string SourceName { get; set; }
        public string QuoteNumber { get; set; }

    }
}
