namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>The EDI document the quote was imported from.</summary>
        public string XMLEDIImport { get; set; }
    }
}
