using System;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>Raised when an invoice was saved: whether a contract was adjusted and whether no invoice is left to make.</summary>
    public delegate void SaveInvoiceEventHandler(object sender, bool isContractAdjusted, bool NoMoreInvoice, EventArgs e);

    /// <summary>Raised by the sales order search with what to search for.</summary>
    public delegate void SearchEventHandler(object sender, SearchSalesOrderFilterType searchType, string[] searchFields, RetrieveSalesOrderType retrieveType,
        DateTime startShipDateRange, DateTime endShipDateRange, SalesOrderBillableType billableType, EventArgs e);

    /// <summary>The packagings an invoice's shipment can be packed in.</summary>
    public class PackagingCollection : List<Packaging> { }
}
