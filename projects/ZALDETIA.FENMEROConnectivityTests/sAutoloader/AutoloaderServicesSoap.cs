/*
 * Declares the SOAP operations that the WCF client proxy implements. Each operation sends its own
 * SOAP action and is serialized with XmlSerializer, and a ReplyAction of "*" lets a reply with any
 * action match.
 */
namespace ZALDETIA.FENMEROConnectivityTests.sAutoloader
{
    /// <summary>
    /// The operations of the Autoloader ASMX service that the connectivity tests call.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace = "http://tempuri.org/", ConfigurationName = "sAutoloader.AutoloaderServicesSoap")]
    public interface AutoloaderServicesSoap
    {
        [System.ServiceModel.OperationContractAttribute(Action = "http://tempuri.org/IsAlive", ReplyAction = "*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        bool IsAlive();

        /// <summary>
        /// The ref string goes both ways: the text passed in is sent, and the text in the reply
        /// replaces it.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action = "http://tempuri.org/BandwidthTest", ReplyAction = "*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        void BandwidthTest(int iSize, ref string stringOutput);
    }
}
