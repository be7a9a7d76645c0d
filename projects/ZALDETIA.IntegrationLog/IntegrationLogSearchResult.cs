using System;
using System.Collections.Generic;
namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSearchResult : IntegrationLog
    {
        public IntegrationLogType IntegrationLogType { get; set; }


        public DateTime CreationDate { get; set; }
        public int ID { get; set; }
        public string Message { get; set; }
        public int Source { get; set; }
        public int TransactionID { get; set; }
        public string SourceName { get; set; }
        public string QuoteNumber { get; set; }

    }
}
