namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>True when EffectiveDate was set on purpose (a bid sheet's date), not left to the quote's default.</summary>
        public bool IsEffectiveDateOverridden { get; set; }
    }
}
