namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>How a client takes its invoices: the values of InvoiceInfo.InvoiceMethod and Invoice.InvoiceMethod,
    /// the client's FaxEmailMethods as the client set-up (ZALDETIA.AdministrativeUI) stores it.</summary>
    public static class InvoiceMethod
    {
        public const int Print = (int)TormeVex.FaxEmailMethods.Print;
        public const int Fax = (int)TormeVex.FaxEmailMethods.Fax;
        public const int Email = (int)TormeVex.FaxEmailMethods.Email;
        public const int EDI = (int)TormeVex.FaxEmailMethods.EDI;
    }
}
