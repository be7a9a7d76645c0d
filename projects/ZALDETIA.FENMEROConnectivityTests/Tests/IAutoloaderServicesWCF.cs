/*
 * Declares a WCF service contract with a liveness check and a bandwidth test that takes a size and
 * returns text through an out parameter.
 */
using System.ServiceModel;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    [ServiceContract(Namespace = "http://FENMERO")]
    internal interface IAutoloaderServicesWCF
    {
        [OperationContract]
        bool IsAlive();
        [OperationContract]
        void BandwidthTest(int iSize, out string stringOutput);
    }
}
