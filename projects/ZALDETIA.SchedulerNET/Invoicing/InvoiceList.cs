namespace TormeVex.Invoicing
{
    /// <summary>
    /// The name the invoice screens give the invoice list (ZALDETIA.SchedulerNET.InvoiceList),
    /// which the data access hands out, so that both names take its lists.
    /// </summary>
    public class InvoiceList : ZALDETIA.SchedulerNET.InvoiceList
    {
    }
}
