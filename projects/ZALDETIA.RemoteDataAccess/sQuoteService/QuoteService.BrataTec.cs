/*
 * SOAP proxy calls for ordering a quote, each a document/literal wrapped request in the tempuri
 * namespace whose action names the web method. Invoke takes the arguments in the method's order,
 * ref ones with their current value, and returns the result first and the ref value second.
 */
namespace ZALDETIA.RemoteDataAccess.sQuoteService
{
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using WeltaRia.WebCommon;

    /// <summary>The QuoteService calls of the delayed release's service order.</summary>
    public partial class QuoteService
    {
        [SoapDocumentMethod("http://tempuri.org/GetHashCodesForLineItemMasters", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetHashCodesForLineItemMasters(System.Guid machineID, System.Guid userID, System.Guid quoteID, ref TormeVex.LineItemMasterHashCode[] hashCodes)
        {
            object[] results = this.Invoke("GetHashCodesForLineItemMasters", new object[] { machineID, userID, quoteID, hashCodes });
            // results[0] is the ReturnCodes and results[1] the ref array; a null array stays null,
            // which the caller turns into an empty list.
            hashCodes = (TormeVex.LineItemMasterHashCode[])results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/Order", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes Order(System.Guid userID, string quoteSerialization, TormeVex.LineItemMasterHashCode[] hashCodes, System.Guid orderID, bool submit, ref string orderData)
        {
            object[] results = this.Invoke("Order", new object[] { userID, quoteSerialization, hashCodes, orderID, submit, orderData });
            orderData = (string)results[1];
            return (ReturnCodes)results[0];
        }
    }
}
