using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>The quote service calls BrataTec's delayed release makes to order a service order.</summary>
    public partial class RemoteDataAccess
    {
        /// <summary>The server's hash codes of the quote's lines, which the order sends back to show what the client saw.</summary>
        public ReturnCodes DoGetHashCodesForLineItemMasters(ref LineItemMasterHashCodeList HashCodes, Guid MachineID, Guid UserID, Guid QuoteID)
        {
            LineItemMasterHashCode[] aHashCodes = null;
            ReturnCodes eResult;
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                eResult = oService.GetHashCodesForLineItemMasters(MachineID, UserID, QuoteID, ref aHashCodes);
            }
            HashCodes = new LineItemMasterHashCodeList();
            if (aHashCodes != null)
                HashCodes.AddRange(aHashCodes);
            return eResult;
        }

        /// <summary>Orders the quote on the server; the server's answer (an XML document) comes back in OrderData.</summary>
        public ReturnCodes DoOrder(clsQuotation Quote, ref string OrderData, LineItemMasterHashCodeList HashCodes, Guid OrderID, bool Submit)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.Order(m_oUser.UserID, Quote.GetSerialization(), HashCodes.ToArray(), OrderID, Submit, ref OrderData);
            }
        }
    }
}
