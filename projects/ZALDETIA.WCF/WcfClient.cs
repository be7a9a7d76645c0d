using System.ServiceModel;
using System.ServiceModel.Channels;

namespace ZALDETIA.WCF
{
    /// <summary>A WCF client of contract T on a binding and address, whose channel the caller calls directly.</summary>
    public class WcfClient<T> : ClientBase<T> where T : class
    {
        public WcfClient(Binding binding, EndpointAddress endpointAddress)
            : base(binding, endpointAddress)
        {
        }

        public new T Channel
        {
            get { return base.Channel; }
        }
    }
}
