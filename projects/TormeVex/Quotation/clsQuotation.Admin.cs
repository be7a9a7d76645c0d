namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>A quote begun with the tag, header and shipping information given; what is null keeps its default.</summary>
        public clsQuotation(PersonalInfoTag oPIT, clsQuoteHeader oQuoteHeader, ClientShippingInfo oShippingInfo)
        {
            PIT = oPIT ?? PIT;
            QuoteHeader = oQuoteHeader ?? QuoteHeader;
            ShippingInfo = oShippingInfo ?? ShippingInfo;
        }
    }
}
