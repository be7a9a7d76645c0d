/*
 * Estimates download throughput from the Autoloader web service by calling its BandwidthTest
 * method with 1024-byte requests in a loop for about seven seconds. RunTest builds an ASMX or WCF
 * client into the two fields through HelperFunctions.CreateWebService. DownloadTest uses whichever
 * of them is set, and the finally block closes the client and clears both fields.
 */
using System;
using System.Diagnostics;
using System.ServiceModel;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    /// <summary>
    /// A simple test that just checks for response time and returns bytes/sec
    /// </summary>
    public class BandwidthTest : AConnectivityTest
    {
        /// <summary>
        /// Only one of these is set at a time, chosen by CreateWebService from the service name;
        /// CloseWebService resets both to null after each run.
        /// </summary>
        private ZALDETIA.FENMEROConnectivityTests.sAutoloader.AutoloaderServicesSoapClient oAutoloaderASMX = null;
        private IAutoloaderServicesWCF oAutoloaderWCF = null;

        #region AConnectivityTest implementation

        public override string Title
        {
            get
            {
                return FENMEROConnectivityTestsResources.Strings.BandwidthTestTitle;
            }
        }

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

                Stopwatch oTimer = new Stopwatch();
                // 2 to the power 10, so each call requests 1024.
                int iDataSize = Convert.ToInt32(Math.Pow(2, 10));
                int iCount = 0;

                TestPerformed = "Request to download multiple messages of data from Autoloader webservices over 7 seconds of time";
                oTimer.Start();
                // Elapsed.Seconds is checked only between calls, so the last call can push the
                // total past seven seconds; that is why the rate below uses the measured
                // milliseconds rather than seven.
                while (oTimer.Elapsed.Seconds < 7)
                {
                    bReturnVal = DownloadTest(iDataSize);
                    // The first failed call ends the loop and fails the test, even if earlier
                    // calls succeeded.
                    if (!bReturnVal)
                    {
                        ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.BandwidthTestFailure, sRemoteServer + sAutoloaderService);
                        break;
                    }
                    else
                    {
                        iCount++;
                        bReturnVal = true;
                    }
                }
                oTimer.Stop();

                if (bReturnVal)
                {
                    // The rate counts the requested size per call, not the length of the returned
                    // string. Example: 350 successful calls of 1024 bytes in 7000 ms give 358400 /
                    // 7.0 = 51200 bytes per second.
                    int iBytesPerSecond = Convert.ToInt32((iDataSize * iCount) / (Convert.ToDouble(oTimer.ElapsedMilliseconds) / 1000));
                    ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.BandwidthTestSuccess, string.Format(FENMEROConnectivityTestsResources.Strings.BandwidthTestBytesPerSecond, iBytesPerSecond.ToString()));
                    ErrorCode = 0;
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
        #endregion

        /// <summary>
        /// Downloads a message of strings that is specified by the size of the data
        /// </summary>
        /// <param name="iDataSize"></param>
        /// <returns></returns>
        private bool DownloadTest(int iDataSize)
        {
            bool bReturnVal = false;
            
            // NADA is a sentinel: a call passes only if the service replaced it, and with no
            // client set the result stays false.
            string sTestString = "NADA";
            if (oAutoloaderASMX != null)
            {
                oAutoloaderASMX.BandwidthTest(iDataSize, ref sTestString);
                bReturnVal = sTestString != "NADA";
            }
            else if (oAutoloaderWCF != null)
            {
                oAutoloaderWCF.BandwidthTest(iDataSize, out sTestString);
                bReturnVal = sTestString != "NADA";
            }
            
            return bReturnVal;
        }
    }
}
