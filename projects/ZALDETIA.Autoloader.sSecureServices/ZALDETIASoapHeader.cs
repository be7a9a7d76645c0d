namespace ZALDETIA.Autoloader.sSecureServices
{
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    /// <summary>
    /// SOAP header of the SecureServices proxy: carries the session id of the signed-in user.
    /// </summary>
    [XmlType(Namespace = "http://tempuri.org/")]
    [XmlRoot(Namespace = "http://tempuri.org/", IsNullable = false)]
    public class ZALDETIASoapHeader : SoapHeader
    {
        public string SessionID;
    }
}
