using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;

namespace ZALDETIA.WCF
{
    /// <summary>
    /// Puts the session ID into the header of each call the endpoint's client sends (the header
    /// ZALDETIAMessageHeaderWCF reads on the server). Its one caller hands an empty second value,
    /// which nothing here reads.
    /// </summary>
    public class ZALDETIAHeaderInjectionBehavior : IEndpointBehavior, IClientMessageInspector
    {
        private readonly string m_sSessionID;

        public ZALDETIAHeaderInjectionBehavior(string SessionID, string Unused)
        {
            m_sSessionID = SessionID;
        }

        public object BeforeSendRequest(ref Message request, System.ServiceModel.IClientChannel channel)
        {
            request.Headers.Add(MessageHeader.CreateHeader(ZALDETIAMessageHeaderWCF.SessionIDHeaderName, ZALDETIAMessageHeaderWCF.HeaderNamespace, m_sSessionID));
            return null;
        }

        public void AfterReceiveReply(ref Message reply, object correlationState)
        {
        }

        public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime)
        {
            clientRuntime.MessageInspectors.Add(this);
        }

        public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters)
        {
        }

        public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
        {
        }

        public void Validate(ServiceEndpoint endpoint)
        {
        }
    }
}
