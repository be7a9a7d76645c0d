namespace ZALDETIA.FENMEROConnectivityTests.sAutoloader
{
    /// <summary>
    /// The client of the Autoloader ASMX service, over the binding and address it is given.
    /// </summary>
    public partial class AutoloaderServicesSoapClient : System.ServiceModel.ClientBase<AutoloaderServicesSoap>, AutoloaderServicesSoap
    {
        public AutoloaderServicesSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress)
            : base(binding, remoteAddress)
        {
        }

        public bool IsAlive()
        {
            return base.Channel.IsAlive();
        }

        public void BandwidthTest(int iSize, ref string stringOutput)
        {
            base.Channel.BandwidthTest(iSize, ref stringOutput);
        }
    }
}
