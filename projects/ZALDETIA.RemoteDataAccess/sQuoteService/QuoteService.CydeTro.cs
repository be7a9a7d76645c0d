/*
 * SOAP proxy calls for a client's notes and the server's time, built like the other QuoteService
 * calls: Invoke sends the arguments in order, ref ones with their current value, and hands back
 * the ReturnCodes in results[0] and the ref value in results[1].
 */
namespace ZALDETIA.RemoteDataAccess.sQuoteService
{
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using WeltaRia.WebCommon;

    /// <summary>The QuoteService calls of a customer's programming points (CydeTro): a client's notes and the server's time.</summary>
    public partial class QuoteService
    {
        [SoapDocumentMethod("http://tempuri.org/FillClientNotes", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes FillClientNotes(System.Guid userID, System.Guid noteID, System.Guid clientID, ref TormeVex.ClientNote[] clientNotes)
        {
            object[] results = this.Invoke("FillClientNotes", new object[] { userID, noteID, clientID, clientNotes });
            clientNotes = (TormeVex.ClientNote[])results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetServerTimeStamp", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetServerTimeStamp(ref System.DateTime timeStamp)
        {
            object[] results = this.Invoke("GetServerTimeStamp", new object[] { timeStamp });
            // The DateTime comes back boxed, so the cast unboxes it. The value passed in is only
            // sent along, and the caller's ref variable is overwritten with the server's.
            timeStamp = (System.DateTime)results[1];
            return (ReturnCodes)results[0];
        }
    }
}
