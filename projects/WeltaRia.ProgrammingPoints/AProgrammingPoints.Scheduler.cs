namespace WeltaRia.ProgrammingPoints
{
    public abstract partial class AProgrammingPoints
    {
        /// <summary>
        /// The shipping and handling a new invoice charges. By default what the sales order's
        /// shipping and handling leaves after earlier invoices (negative when they billed more).
        /// </summary>
        public virtual double CalculateShippingChargeForInvoice(CalculateShippingChargeForInvoice parameters)
        {
            return parameters.Invoice.TotalDealerShippingAndHandling - parameters.Invoice.TotalInvoicedFreightCharges;
        }
    }
}
