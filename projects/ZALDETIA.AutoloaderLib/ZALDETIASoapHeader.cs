namespace ZALDETIA.AutoloaderLib.sAutoloader
{
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    /// <summary>
    /// SOAP header of the AutoloaderServices proxy: carries the session id of the signed-in user.
    /// </summary>
    [XmlType(Namespace = "http://tempuri.org/")]
    [XmlRoot(Namespace = "http://tempuri.org/", IsNullable = false)]
    public class ZALDETIASoapHeader : SoapHeader
    {
        public string SessionID;
    }
}
