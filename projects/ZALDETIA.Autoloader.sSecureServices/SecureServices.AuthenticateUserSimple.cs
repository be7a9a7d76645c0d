namespace ZALDETIA.Autoloader.sSecureServices
{
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;

    public partial class SecureServices
    {
        /// <summary>
        /// Signs the user in; on success userID and sessionID name the user and the new session.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/AuthenticateUserSimple", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public bool AuthenticateUserSimple(string userName, string password, out System.Guid userID, out string sessionID)
        {
            object[] results = this.Invoke("AuthenticateUserSimple", new object[] { userName, password });
            userID = (System.Guid)results[1];
            sessionID = (string)results[2];
            return (bool)results[0];
        }
    }
}
