using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using GarvaFen;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using ZALDETIA.WCF;

namespace ZALDETIA.WCF.Tests
{
    public class SessionHeaderTests
    {
        /// <summary>
        /// The client's programming points (GarvaFen) reach the customer's web service beside QuoteService through a
        /// WcfClient whose calls carry the signed-in user's session ID in the header the service reads.
        /// </summary>
        [Fact]
        public void TheCustomWebServicesCallsCarryTheUsersSessionID()
        {
            List<string> oRequests = new List<string>();
            HttpListener oServer;
            int iPort = SoapService.Start(oRequests, "<IsAliveResponse xmlns=\"http://tempuri.org/\"><IsAliveResult>true</IsAliveResult></IsAliveResponse>", out oServer);
            string sAppPath = Path.Combine(Path.GetTempPath(), "wcf-client-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sAppPath);
            File.WriteAllText(Path.Combine(sAppPath, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + iPort + "\" QuoteService=\"/Services/QuoteService.asmx\" /></config>");
            clsApplicationObject oAppObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(sAppPath) };
            oAppObject.User.SessionCookie.SessionID = "session-42";

            try
            {
                new ProgrammingPoints().CreateAlveVioCustomCPServicesWCF(oAppObject).IsAlive();
            }
            catch (Exception)
            {
                // the stand-in's answer is not a WS binding's reply; the request is what counts
            }
            oServer.Stop();
            Directory.Delete(sAppPath, true);

            Assert.Single(oRequests);
            Assert.Contains("<SessionID xmlns=\"" + ZALDETIAMessageHeaderWCF.HeaderNamespace + "\">session-42</SessionID>", oRequests[0]);
        }
    }
}
