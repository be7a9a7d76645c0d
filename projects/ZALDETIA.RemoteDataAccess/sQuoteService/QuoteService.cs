namespace ZALDETIA.RemoteDataAccess.sQuoteService
{
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using WeltaRia.WebCommon;

    /// <summary>
    /// The client of the QuoteService ASMX service: the calls RemoteDataAccess makes.
    /// </summary>
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "QuoteServiceSoap", Namespace = "http://tempuri.org/")]
    public partial class QuoteService : SoapHttpClientProtocol
    {
        public QuoteService(string url)
        {
            this.Url = url;
        }

        [SoapDocumentMethod("http://tempuri.org/GetCurrentMessage", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetCurrentMessage(System.Guid machineID, System.Guid userID, ref string message)
        {
            object[] results = this.Invoke("GetCurrentMessage", new object[] { machineID, userID, message });
            message = (string)results[1];
            return (ReturnCodes)results[0];
        }
    }
}
