using System;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    /// <summary>
    /// Streamlines creation of SOAP and WCF webServices and bind to whatever type is necessary
    /// </summary>
    class HelperFunctions
    {
        /// <summary>
        /// Create a ASMX or WCF webservice based on the Autoloader service string
        /// </summary>
        /// <param name="sRemoteServer"></param>
        /// <param name="sAutoloaderService"></param>
        /// <param name="oAutoloaderASMX"></param>
        /// <param name="oAutoloaderWCF"></param>

        internal static void CreateWebService(string sRemoteServer, string sAutoloaderService, 
            ref ZALDETIA.FENMEROConnectivityTests.sAutoloader.AutoloaderServicesSoapClient oAutoloaderASMX, 
            ref IAutoloaderServicesWCF oAutoloaderWCF)
        {          
            // An address ending in "svc", in any case, gets a WCF channel; anything else gets an
            // ASMX client. Only the matching ref argument is assigned. The other keeps the value
            // passed in.
            if (sAutoloaderService.ToLower().EndsWith("svc"))
            {
                //create a wcf webservice connection
                WSHttpBinding oWSBinding = new WSHttpBinding();
                // Raised to 1,000,000 so larger replies are accepted. The WCF defaults are 8192
                // for string content and 65536 for message size.
                oWSBinding.ReaderQuotas.MaxStringContentLength = 1000000;
                oWSBinding.ReaderQuotas.MaxArrayLength = 1000000;
                oWSBinding.MaxReceivedMessageSize = 1000000;
                // An "https" server address needs transport security; plain http runs with none.
                // The server binding has to agree.
                if (sRemoteServer.ToUpper().StartsWith("HTTPS"))
                    oWSBinding.Security.Mode = SecurityMode.Transport;
                else
                    oWSBinding.Security.Mode = SecurityMode.None;
                oWSBinding.MessageEncoding = WSMessageEncoding.Text;

                EndpointAddress addr = new EndpointAddress(sRemoteServer + sAutoloaderService);
                WcfClient<IAutoloaderServicesWCF> oWCFClient = new WcfClient<IAutoloaderServicesWCF>(oWSBinding, addr);
                oAutoloaderWCF = oWCFClient.Channel;
            }
            else
            {
                //create a asmx webservice connection
                BasicHttpBinding oWSBinding = new BasicHttpBinding();
                    
                // The ASMX service is reached through a BasicHttpBinding with default quotas and
                // default security.
                EndpointAddress addr = new EndpointAddress(sRemoteServer + sAutoloaderService);
                oAutoloaderASMX = new ZALDETIA.FENMEROConnectivityTests.sAutoloader.AutoloaderServicesSoapClient(oWSBinding, addr);
            }
        }

        /// <summary>
        /// Closes whichever client CreateWebService made (aborting a faulted one, or one that
        /// fails to close) and clears both references.
        /// </summary>
        internal static void CloseWebService(
            ref ZALDETIA.FENMEROConnectivityTests.sAutoloader.AutoloaderServicesSoapClient oAutoloaderASMX,
            ref IAutoloaderServicesWCF oAutoloaderWCF)
        {
            ICommunicationObject oClient = (oAutoloaderASMX as ICommunicationObject) ?? (oAutoloaderWCF as ICommunicationObject);
            if (oClient != null)
            {
                try
                {
                    if (oClient.State == CommunicationState.Faulted)
                    {
                        oClient.Abort();
                    }
                    else
                    {
                        oClient.Close();
                    }
                }
                catch (Exception)
                {
                    oClient.Abort();
                }
            }
            oAutoloaderASMX = null;
            oAutoloaderWCF = null;
        }
    }

    /// <summary>
    /// Allows us to encapsulate the construction and use of a WCF webservice client
    /// </summary>
    /// <typeparam name="T"></typeparam>
    class WcfClient<T> : ClientBase<T> where T : class
    {
        /// <summary>
        /// Class constructor
        /// </summary>
        /// <param name="binding"></param>
        /// <param name="endpointAddress"></param>
        public WcfClient(Binding binding, EndpointAddress endpointAddress)
            : base(binding, endpointAddress)
        {
        }

        /// <summary>
        /// Exposes the base class's protected channel so calls can be made on it directly
        /// </summary>
        public T Channel
        {
            get
            {
                return base.Channel;
            }
        }
    }
}
