using System;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>Raised by the invoice search with the search type, its fields, which sales orders to retrieve, the ship date range and whether billable ones only.</summary>
    public delegate void SearchEventHandler(object sender, SearchSalesOrderFilterType searchType, string[] searchFields, RetrieveSalesOrderType retrieveType, DateTime startShipDateRange, DateTime endShipDateRange, SalesOrderBillableType billableType, EventArgs e);

    /// <summary>Raised when an invoice was saved: whether a contract was adjusted and whether no invoice is left to select.</summary>
    public delegate void SaveInvoiceEventHandler(object sender, bool isContractAdjusted, bool NoMoreInvoice, EventArgs e);
}
