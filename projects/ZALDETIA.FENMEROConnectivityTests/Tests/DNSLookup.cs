/*
 * Checks that name resolution works by resolving a fixed public host name; any exception fails the
 * test with DNSLookupFailed.
 */
using System.Net;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    public class DNSLookup : AConnectivityTest
    {
        public override string Title
        {
            get { return FENMEROConnectivityTestsResources.Strings.DNSLookupTitle; }
        }

        public override bool RunTest()
        {
            string sURL = "www.google.com";
            try
            {
                TestPerformed = "Perform a DNS lookup on www.google.com";
                // Only whether this throws matters; the returned host entry is discarded.
                Dns.GetHostEntry(sURL);
                ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.DNSLookupSuccess,sURL); 
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.NoErrors;
                return true;
            }
            catch
            {
                ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.DNSLookupFailure, sURL);
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.DNSLookupFailed  ;
                return false;
            }
        }
    }
}
