namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>How a client takes its invoices: the values of InvoiceInfo.InvoiceMethod and Invoice.InvoiceMethod.</summary>
    public static class InvoiceMethod
    {
        public const int Print = 0;
        public const int Fax = 1;
        public const int Email = 2;
        public const int EDI = 3;
    }
}
