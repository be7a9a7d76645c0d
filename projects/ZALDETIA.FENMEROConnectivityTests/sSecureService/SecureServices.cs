/*
 * Calls the SecureServices endpoint over SOAP through SoapHttpClientProtocol. Each method packs
 * its inputs into an object array for Invoke, which posts a wrapped document-literal request to
 * Url and returns the reply's values in order. The constructor takes Url from the project
 * settings, so the address comes from configuration rather than being fixed here. Out parameters
 * are filled from the reply array: a method's return value sits at index 0, and the out values
 * follow in declaration order.
 */
namespace ZALDETIA.FENMEROConnectivityTests.sSecureService
{
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;

    /// <summary>
    /// The client of the SecureServices ASMX service: the key exchange, versioning and sign-in
    /// calls that the connectivity tests make.
    /// </summary>
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "SecureServicesSoap", Namespace = "http://tempuri.org/")]
    public partial class SecureServices : SoapHttpClientProtocol
    {
        /// <summary>
        /// Url must be set before any call, because Invoke posts to it. A later change to the
        /// setting only affects clients created after that change.
        /// </summary>
        public SecureServices()
        {
            this.Url = global::ZALDETIA.FENMEROConnectivityTests.Properties.Settings.Default.FENMEROConnectivityTests_sSecureService_SecureServices;
        }

        /// <summary>
        /// Sends the serialized KeyExchangeInputParams; the reply is the serialized KeyExchangeOutputParams.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/KeyExchange", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string KeyExchange(string sXML)
        {
            // Invoke blocks until the reply arrives, and a SOAP fault comes back as a thrown
            // exception rather than as a value.
            object[] results = this.Invoke("KeyExchange", new object[] { sXML });
            return (string)results[0];
        }

        [SoapDocumentMethod("http://tempuri.org/InitializeVersioning", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void InitializeVersioning(string input, out string output)
        {
            // InitializeVersioning returns nothing on the wire, so its only reply value, output,
            // lands at index 0.
            object[] results = this.Invoke("InitializeVersioning", new object[] { input });
            output = (string)results[0];
        }

        /// <summary>
        /// Signs in with the encrypted user name, password and key; the expiration is local time.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/AuthenticateUserSimple2", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool AuthenticateUserSimple2(byte[] userName, byte[] password, byte[] webAuthenticationKey, System.Guid keyID, out System.Guid userID, out string sessionID, out System.DateTime expirationTime, out byte[] encryptedSessionKey)
        {
            // Only the four inputs are sent; the out parameters are not part of the request and
            // arrive in the reply.
            object[] results = this.Invoke("AuthenticateUserSimple2", new object[] { userName, password, webAuthenticationKey, keyID });
            // The reply holds the bool at 0, then userID, sessionID, expirationTime and
            // encryptedSessionKey at 1 to 4. Reordering these casts would throw
            // InvalidCastException.
            userID = (System.Guid)results[1];
            sessionID = (string)results[2];
            expirationTime = (System.DateTime)results[3];
            encryptedSessionKey = (byte[])results[4];
            // The out values are assigned before the result is returned, so they are set even when
            // the sign-in reports false.
            return (bool)results[0];
        }

        /// <summary>
        /// As AuthenticateUserSimple2, the expiration being UTC.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/AuthenticateUserSimple3", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool AuthenticateUserSimple3(byte[] userName, byte[] password, byte[] webAuthenticationKey, System.Guid keyID, out System.Guid userID, out string sessionID, out System.DateTime expirationTime, out byte[] encryptedSessionKey)
        {
            // The request and reply layout match AuthenticateUserSimple2, and only the SOAP action
            // differs. Nothing here converts expirationTime between local time and UTC.
            object[] results = this.Invoke("AuthenticateUserSimple3", new object[] { userName, password, webAuthenticationKey, keyID });
            userID = (System.Guid)results[1];
            sessionID = (string)results[2];
            expirationTime = (System.DateTime)results[3];
            encryptedSessionKey = (byte[])results[4];
            return (bool)results[0];
        }
    }
}
