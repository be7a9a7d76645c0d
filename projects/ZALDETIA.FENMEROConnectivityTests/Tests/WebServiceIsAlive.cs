/*
 * Checks that the Autoloader web service answers its IsAlive call. RunTest reads the server and
 * service settings and has HelperFunctions.CreateWebService build a WCF client when the service
 * name ends in svc, or an ASMX client otherwise. It calls IsAlive on whichever client was built,
 * and the finally block closes it so both fields are null again for the next run.
 */
using System;
using System.ServiceModel;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    /// <summary>
    /// A test that checks if autoloader webservice is up (needed for most tests)
    /// </summary>
    class WebServiceIsAlive : AConnectivityTest
    {
        /// <summary>
        /// CreateWebService fills these and CloseWebService clears them within each RunTest.
        /// </summary>
        private ZALDETIA.FENMEROConnectivityTests.sAutoloader.AutoloaderServicesSoapClient oAutoloaderASMX = null;
        private IAutoloaderServicesWCF oAutoloaderWCF = null;

        public override string Title
        {
            get
            {
                return FENMEROConnectivityTestsResources.Strings.WebServiceIsAliveTitle;
            }
        }

        /// <summary>
        /// Returns whether the autoloader web service is online
        /// </summary>
        /// <returns></returns>
        public override bool RunTest()
        {
            bool bReturnVal = false;

            try
            {
                string sRemoteServer = string.Empty;
                string sAutoloaderService = string.Empty;
                string sResult;

                if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("RemoteServer1", ref sRemoteServer, out sResult))
        {
                    throw new Exception(sResult);
        }

                if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("AutoloaderService", ref sAutoloaderService, out sResult))
                {
                    throw new Exception(sResult);
                }

                HelperFunctions.CreateWebService(sRemoteServer, sAutoloaderService, ref oAutoloaderASMX, ref oAutoloaderWCF);

                TestPerformed = "Contact Autoloader webservice's IsAlive WebMethod";

                //see if method works and connectivity is fine
                if (oAutoloaderASMX != null)
                    bReturnVal = oAutoloaderASMX.IsAlive();
                else if (oAutoloaderWCF != null)
                    bReturnVal = oAutoloaderWCF.IsAlive();
                
                // A false reply and no client at all both end here as UnableToContactWebService
                // with the full service URL in the message; an exception gives the same code but
                // carries the exception's own message.
                if (bReturnVal)
                {
                    ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.WebServiceIsAliveSuccess, sRemoteServer + sAutoloaderService);
                    ErrorCode = (int)FENMEROConnectivityTestErrorCodes.NoErrors;
                }
                else
                {
                    ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.WebServiceIsAliveFailure, sRemoteServer + sAutoloaderService);
                    ErrorCode = (int)FENMEROConnectivityTestErrorCodes.UnableToContactWebService;
                }
            }
            catch (Exception ex)
            {
                ResultMessage = ex.Message;
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.UnableToContactWebService;
                bReturnVal = false;
            }
            finally
            {
                HelperFunctions.CloseWebService(ref oAutoloaderASMX, ref oAutoloaderWCF);
            }

            return bReturnVal;
        }
    }
}
