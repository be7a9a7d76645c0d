/*
 * Client-side SOAP calls for the user's favorites, their count, name checks and client lookups.
 * Each method builds an argument array, passes it with the operation name to
 * SoapHttpClientProtocol.Invoke, and unboxes the returned object array. Element 0 is always the
 * ReturnCodes result, and element 1 replaces the caller's single ref argument. Ref arguments are
 * sent to the service as well, because they sit in the request array beside the inputs.
 */
namespace ZALDETIA.RemoteDataAccess.sQuoteService
{
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using WeltaRia.WebCommon;

    /// <summary>The QuoteService calls of the favorites window: the user's favorites (as serializations, as quotes travel), the user's clients and a client's name.</summary>
    public partial class QuoteService
    {
        /// <summary>
        /// The SOAPAction and the wrapped literal request and response elements are all in the
        /// tempuri.org namespace, so the service has to declare the same action and namespaces for
        /// the call to be matched.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetAllUserFavorites", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetAllUserFavorites(System.Guid userID, bool loadUnitConfiguration, ref string[] favoriteSerializations)
        {
            // favoriteSerializations goes out with the request because it is part of the argument
            // array. results[1] then replaces the caller's array with whatever the service
            // returned, which may differ in length or be a new instance.
            object[] results = this.Invoke("GetAllUserFavorites", new object[] { userID, loadUnitConfiguration, favoriteSerializations });
            favoriteSerializations = (string[])results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetUserFavoriteCount", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetUserFavoriteCount(System.Guid userID, ref int count)
        {
            // count is boxed into the request. On return, results[1] is unboxed to int, so a null
            // in that slot throws instead of leaving count unchanged.
            object[] results = this.Invoke("GetUserFavoriteCount", new object[] { userID, count });
            count = (int)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/SaveFavorite", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes SaveFavorite(string favoriteSerialization, ref int favoriteID)
        {
            // favoriteID travels both ways. The value in results[1] overwrites whatever the caller
            // sent, so the caller gets the ID as the service reports it.
            object[] results = this.Invoke("SaveFavorite", new object[] { favoriteSerialization, favoriteID });
            favoriteID = (int)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/DeleteFavorite", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes DeleteFavorite(int favoriteID, System.Guid userID)
        {
            // There are no ref parameters, so only element 0 of the result array is read and cast
            // to ReturnCodes.
            return (ReturnCodes)this.Invoke("DeleteFavorite", new object[] { favoriteID, userID })[0];
        }

        [SoapDocumentMethod("http://tempuri.org/IsFavoriteNameUnique", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes IsFavoriteNameUnique(System.Guid userID, string favoriteName, ref bool isUnique)
        {
            // favoriteName is an input only and is never read back. isUnique is sent with its
            // current value and then overwritten from results[1].
            object[] results = this.Invoke("IsFavoriteNameUnique", new object[] { userID, favoriteName, isUnique });
            isUnique = (bool)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetClientName", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetClientName(System.Guid clientID, ref string clientName)
        {
            object[] results = this.Invoke("GetClientName", new object[] { clientID, clientName });
            clientName = (string)results[1];
            return (ReturnCodes)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/GetUsersToClients", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ReturnCodes GetUsersToClients(System.Guid userID, ref System.Guid[] clientIDs)
        {
            // The caller's clientIDs array is serialized into the request and then replaced by the
            // array in results[1].
            object[] results = this.Invoke("GetUsersToClients", new object[] { userID, clientIDs });
            clientIDs = (System.Guid[])results[1];
            return (ReturnCodes)results[0];
        }
    }
}
