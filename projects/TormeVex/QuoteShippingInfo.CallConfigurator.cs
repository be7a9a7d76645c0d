namespace TormeVex
{
    public partial class QuoteShippingInfo
    {
        /// <summary>The client shipping record the quote was changed to; Guid.Empty when it keeps the client's own.</summary>
        public System.Guid ClientChangeShippingID { get; set; }
    }
}
