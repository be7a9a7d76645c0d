namespace TormeVex
{
    public partial class InsuranceCharge
    {
        /// <summary>Whether the invoice being made charges it.</summary>
        public bool AppliedToInvoice { get; set; }
        public string Name { get; set; } = string.Empty;
        public double TotalCustomerPrice { get; set; }
    }
}
