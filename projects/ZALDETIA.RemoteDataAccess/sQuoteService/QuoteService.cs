/*
 * SOAP client proxy for the quote service. The constructor fixes the endpoint, and each method
 * packs its arguments into an object array in declaration order, calls Invoke with the operation
 * name, then unboxes the results. Element 0 is always the ReturnCodes value. Elements from 1
 * onward refill the ref parameters in the order they are declared, while plain parameters are sent
 * but never read back. The class is partial, so the favorites part follows the same Invoke pattern
 * and shares this binding and Url.
 */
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
        /// <summary>
        /// Url is the address Invoke posts to, so a proxy built here talks to that endpoint until
        /// Url is reassigned.
        /// </summary>
        public QuoteService(string url)
        {
            this.Url = url;
        }

        /// <summary>
        /// With the Wrapped parameter style, the request body is one GetCurrentMessage element in
        /// the tempuri.org namespace holding machineID, userID and message as children, in that
        /// order.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetCurrentMessage", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetCurrentMessage(System.Guid machineID, System.Guid userID, ref string message)
        {
            // message is a ref argument, so its current value is serialized into the request
            // before results[1] overwrites it.
            object[] results = this.Invoke("GetCurrentMessage", new object[] { machineID, userID, message });
            message = (string)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/FillUserClass", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes FillUserClass(string userName, string password, System.Guid userID, ref string userSerialization)
        {
            // userName, password and userID go out in the request in the order listed. Only
            // userSerialization comes back, taken from results[1].
            object[] results = this.Invoke("FillUserClass", new object[] { userName, password, userID, userSerialization });
            userSerialization = (string)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/FillGroupsClass", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes FillGroupsClass(System.Guid userID, string groupName, ref string[] groupSecurityXMLs)
        {
            // groupName is sent as an input. groupSecurityXMLs is sent too, then replaced by the
            // string array the service returns.
            object[] results = this.Invoke("FillGroupsClass", new object[] { userID, groupName, groupSecurityXMLs });
            groupSecurityXMLs = (string[])results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetApplicationVersions", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetApplicationVersions(ref ZALDETIA.Versioning.FENMEROApplicationVersion[] versions)
        {
            // The argument array holds only versions, so a reply has two elements: [0] the code
            // and [1] the filled version array.
            object[] results = this.Invoke("GetApplicationVersions", new object[] { versions });
            versions = (ZALDETIA.Versioning.FENMEROApplicationVersion[])results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetQuoteFromServerUpdatesOnly", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetQuoteFromServerUpdatesOnly(System.Guid quoteID, bool loadLineItems, string heldQuoteSerialization, string drawingComparison,
            string unitConfigurationComparison, string[] attachmentHashCodes, ref string quoteSerialization, ref string quoteHeaderXML, ref string log)
        {
            // All nine arguments go out, including the three ref strings. The six inputs before
            // them are never read back.
            object[] results = this.Invoke("GetQuoteFromServerUpdatesOnly", new object[] { quoteID, loadLineItems, heldQuoteSerialization, drawingComparison,
                unitConfigurationComparison, attachmentHashCodes, quoteSerialization, quoteHeaderXML, log });
            // The indexes follow the order of the ref parameters: in a four-element result, [1] is
            // quoteSerialization, [2] quoteHeaderXML and [3] log. Adding or reordering ref
            // parameters means moving these indexes with them.
            quoteSerialization = (string)results[1];
            quoteHeaderXML = (string)results[2];
            log = (string)results[3];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/IsQuoteLocked", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes IsQuoteLocked(System.Guid quoteID, ref int reason)
        {
            // reason is unboxed from results[1] to int, so a null in that slot throws rather than
            // keeping the caller's value.
            object[] results = this.Invoke("IsQuoteLocked", new object[] { quoteID, reason });
            reason = (int)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetClientsForUser", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetClientsForUser(System.Guid userID, bool includeInactive, bool includeProspects, ref TormeVex.NameValue.NameGUID[] clients)
        {
            // The two flags are inputs only. clients is sent with its current contents and
            // replaced by the NameGUID array from results[1].
            object[] results = this.Invoke("GetClientsForUser", new object[] { userID, includeInactive, includeProspects, clients });
            clients = (TormeVex.NameValue.NameGUID[])results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetBaseCampDealerIntegrationStrayInfo", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetBaseCampDealerIntegrationStrayInfo(BaseCampDealerIntegrationStrayInfoInput input, ref BaseCampDealerIntegrationStrayInfoOutput output)
        {
            // output is serialized into the request with input, then replaced by the object the
            // service returns in results[1].
            object[] results = this.Invoke("GetBaseCampDealerIntegrationStrayInfo", new object[] { input, output });
            output = (BaseCampDealerIntegrationStrayInfoOutput)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/UpdateQuoteDealerIntegrationFlag", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes UpdateQuoteDealerIntegrationFlag(System.Guid userID, System.Guid quoteID, int flag, ref string error)
        {
            // flag is sent as an int. error carries no input meaning in this code, but it is still
            // sent, and it is overwritten from results[1].
            object[] results = this.Invoke("UpdateQuoteDealerIntegrationFlag", new object[] { userID, quoteID, flag, error });
            error = (string)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/RetrievePPDBBackendInfo", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes RetrievePPDBBackendInfo(int brandID, int productKnowledgeVersion, string lookups, ref string filledLookups, ref string[] versionDetails)
        {
            // Two ref parameters follow the inputs, so the reply has three elements: [1]
            // filledLookups and [2] versionDetails.
            object[] results = this.Invoke("RetrievePPDBBackendInfo", new object[] { brandID, productKnowledgeVersion, lookups, filledLookups, versionDetails });
            filledLookups = (string)results[1];
            versionDetails = (string[])results[2];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetQuoteLastUpdated", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetQuoteLastUpdated(System.Guid quoteID, ref System.DateTime lastUpdated)
        {
            // lastUpdated is serialized even though it serves as a result. results[1] is unboxed
            // to DateTime, so a null there throws.
            object[] results = this.Invoke("GetQuoteLastUpdated", new object[] { quoteID, lastUpdated });
            lastUpdated = (System.DateTime)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/UploadQuote", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes UploadQuote(System.Guid userID, string quoteSerialization, ref System.DateTime lastServerUpdate)
        {
            // The caller's lastServerUpdate is sent with the upload, then replaced by the DateTime
            // in results[1].
            object[] results = this.Invoke("UploadQuote", new object[] { userID, quoteSerialization, lastServerUpdate });
            lastServerUpdate = (System.DateTime)results[1];
            return (ReturnCodes)results[0];
        }
    }
}
