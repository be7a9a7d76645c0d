using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the status report.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The clients that have orders.</summary>
        public virtual ClientsList GetDistinctCustomersList()
        {
            ClientsList clients = new ClientsList();
            clients.AddRange(FillList<Clients>(Query("GetDistinctCustomersList")));
            return clients;
        }

        /// <summary>The status report's rows, one per sales order, of the clients and statuses, created in the range
        /// (ordered in the range unless its dates are DateTime.MinValue); each range runs from its first day's start to its last day's end.</summary>
        public virtual DataSet StatusReportSearchOnQuote(List<int> Statuses, List<Guid> ClientIDs, DateTime CreationStart, DateTime CreationEnd, DateTime OrderDateStart, DateTime OrderDateEnd)
        {
            return StatusReportSearch("StatusReportSearchOnQuote", Statuses, ClientIDs, CreationStart, CreationEnd, OrderDateStart, OrderDateEnd);
        }

        /// <summary>The status report's rows, one per work order (see StatusReportSearchOnQuote).</summary>
        public virtual DataSet StatusReportSearchOnLine(List<int> Statuses, List<Guid> ClientIDs, DateTime CreationStart, DateTime CreationEnd, DateTime OrderDateStart, DateTime OrderDateEnd)
        {
            return StatusReportSearch("StatusReportSearchOnLine", Statuses, ClientIDs, CreationStart, CreationEnd, OrderDateStart, OrderDateEnd);
        }

        private DataSet StatusReportSearch(string Procedure, List<int> Statuses, List<Guid> ClientIDs, DateTime CreationStart, DateTime CreationEnd, DateTime OrderDateStart, DateTime OrderDateEnd)
        {
            return QuerySet(Procedure, "@Statuses", string.Join(",", Statuses), "@ClientIDs", string.Join(",", ClientIDs),
                "@CreationStart", CreationStart.Date, "@CreationEnd", CreationEnd.Date.AddDays(1).AddSeconds(-1),
                "@OrderDateStart", OrderDateStart == DateTime.MinValue ? (object)null : OrderDateStart.Date,
                "@OrderDateEnd", OrderDateEnd == DateTime.MinValue ? (object)null : OrderDateEnd.Date.AddDays(1).AddSeconds(-1));
        }

        /// <summary>The client's billing address (an empty one, of the client, when it has none).</summary>
        public virtual ClientAddress GetClientAddress(Guid ClientID)
        {
            return FillList<ClientAddress>(Query("GetClientAddress", "@ClientID", ClientID)).FirstOrDefault() ?? new ClientAddress { ClientID = ClientID };
        }
    }
}
