using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Net;
using System.Net.Sockets;
using System.Security;
using System.Text;
using System.Threading;
using System.Xml;
using TormeVex.Quotation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace WeltaRia.BaseCampDealerIntegration.Tests
{
    /// <summary>
    /// Runs the program as the integration handler does: a client folder whose BraberenIP.config points
    /// the quote service at a local stand-in, the credentials on a named pipe, Inputs.xml beside the
    /// program; then reads Outputs.xml.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        static readonly string ProgramFolder = Path.GetDirectoryName(typeof(Program).Assembly.Location);
        readonly string m_sClient = Path.Combine(Path.GetTempPath(), "bcdi-program-" + Guid.NewGuid().ToString("N"));
        readonly Guid m_gUser = Guid.NewGuid();
        readonly Guid m_gQuote = Guid.NewGuid();
        readonly Guid m_gClient = Guid.NewGuid();
        readonly Guid m_gMaster = Guid.NewGuid();
        readonly HttpListener m_oServer = new HttpListener();
        readonly List<string> m_lRequests = new List<string>();

        /// <summary>Replies by web method: result code and the out parameters' XML. A method not listed answers SystemError.</summary>
        readonly Dictionary<string, string[]> m_oReplies = new Dictionary<string, string[]>();

        public ProgramTests()
        {
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            m_oServer.Prefixes.Add("http://127.0.0.1:" + port + "/");
            m_oServer.Start();
            new Thread(Serve) { IsBackground = true }.Start();
            Directory.CreateDirectory(m_sClient);
            File.WriteAllText(Path.Combine(m_sClient, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");

            Reply("FillUserClass", "Success", "<userSerialization>" + SecurityElement.Escape(
                "<User><Manufacturer>false</Manufacturer><SecurityXML>&lt;ZALDETIASecurity /&gt;</SecurityXML></User>") + "</userSerialization>");
            Reply("FillGroupsClass", "Success", "<groupSecurityXMLs><string>&lt;ZALDETIASecurity /&gt;</string></groupSecurityXMLs>");
            Reply("GetApplicationVersions", "Success", Versions("3.5.1.0"));
            clsQuotation oQuote = new clsQuotation { QuotationID = m_gQuote, ClientID = m_gClient, ProjectName = "Lake house" };
            clsLineItemMaster oMaster = new clsLineItemMaster { LineItemMasterID = m_gMaster, Number = 1 };
            clsLineItem oLine = new clsLineItem();
            oLine.ExtraFields[0] = "Oak";
            oMaster.LineItems.Add(oLine);
            oQuote.AddLineItemMaster(oMaster);
            Reply("GetQuoteFromServerUpdatesOnly", "Success", "<quoteSerialization>" + SecurityElement.Escape(oQuote.GetSerialization())
                + "</quoteSerialization><quoteHeaderXML>&lt;QuoteHeader /&gt;</quoteHeaderXML><log />");
            Reply("GetBaseCampDealerIntegrationStrayInfo", "Success", "<output><ClientName>Harbor Homes</ClientName><CurrencyName>USD</CurrencyName></output>");
            Reply("UpdateQuoteDealerIntegrationFlag", "Success", "<error />");
            WriteInputs("");
        }

        void Reply(string sMethod, string sCode, string sOuts)
        {
            m_oReplies[sMethod] = new[] { sCode, sOuts };
        }

        static string Versions(string sAppVersion)
        {
            return "<versions><FENMEROApplicationVersion><Name>FENMERO_App.ver</Name><Version>" + sAppVersion + "</Version></FENMEROApplicationVersion></versions>";
        }

        void WriteInputs(string sMoreAttributes)
        {
            File.WriteAllText(Path.Combine(ProgramFolder, "Inputs.xml"), "<Inputs UserID=\"" + m_gUser + "\" QuoteID=\"" + m_gQuote
                + "\" CurrentDirectory=\"" + m_sClient + "\" " + sMoreAttributes + " />");
            File.WriteAllText(Path.Combine(m_sClient, "FENMERO_App.ver"), "3.5.1.0");
        }

        void Serve()
        {
            try
            {
                while (true)
                {
                    HttpListenerContext oContext = m_oServer.GetContext();
                    string sMethod = oContext.Request.Headers["SOAPAction"].Trim('"').Substring("http://tempuri.org/".Length);
                    lock (m_lRequests) m_lRequests.Add(new StreamReader(oContext.Request.InputStream).ReadToEnd());
                    string[] aReply;
                    if (!m_oReplies.TryGetValue(sMethod, out aReply))
                    {
                        aReply = new[] { "SystemError", string.Empty };
                    }
                    byte[] aBody = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                        + "<" + sMethod + "Response xmlns=\"http://tempuri.org/\"><" + sMethod + "Result>" + aReply[0] + "</" + sMethod + "Result>" + aReply[1]
                        + "</" + sMethod + "Response></soap:Body></soap:Envelope>");
                    oContext.Response.ContentType = "text/xml; charset=utf-8";
                    oContext.Response.OutputStream.Write(aBody, 0, aBody.Length);
                    oContext.Response.Close();
                }
            }
            catch (Exception)
            {
                // the listener was stopped
            }
        }

        /// <summary>
        /// Runs Main with a credentials server on a fresh pipe; returns Outputs.xml's ReturnCode and Error.
        /// The files the program copies from the client folder are removed first, as in a fresh folder.
        /// </summary>
        string[] Run()
        {
            DeleteCopies();
            string sPipe = "bcdi-" + Guid.NewGuid().ToString("N");
            Thread oCredentials = new Thread(() =>
            {
                using (NamedPipeServerStream oPipe = new NamedPipeServerStream(sPipe, PipeDirection.Out))
                {
                    oPipe.WaitForConnection();
                    BinaryWriter oWriter = new BinaryWriter(oPipe, Encoding.UTF8);
                    oWriter.Write("dealer1");
                    oWriter.Write("s3cret");
                    oWriter.Flush();
                }
            }) { IsBackground = true };
            oCredentials.Start();
            Program.Main(new[] { m_sClient, sPipe });
            XmlDocument oOutputs = new XmlDocument();
            oOutputs.Load(Path.Combine(ProgramFolder, "Outputs.xml"));
            return new[] { oOutputs.DocumentElement.GetAttribute("ReturnCode"), oOutputs.DocumentElement.GetAttribute("Error") };
        }

        bool Requested(string sMethod)
        {
            lock (m_lRequests) return m_lRequests.Exists(r => r.Contains("<" + sMethod + " "));
        }

        [Fact]
        public void MissingInputsAreReportedAsAFailure()
        {
            File.Delete(Path.Combine(ProgramFolder, "Inputs.xml"));

            string[] aOutputs = Run();

            Assert.Equal("1", aOutputs[0]);
            Assert.Contains("Inputs.xml", aOutputs[1]);
        }

        [Fact]
        public void RefusedSignInReportsInvalidCredentialsAndStops()
        {
            Reply("FillUserClass", "BadUserNameOrPassword", "<userSerialization />");

            string[] aOutputs = Run();

            Assert.Equal("1", aOutputs[0]);
            Assert.Equal(string.Empty, aOutputs[1]);
            lock (m_lRequests) Assert.Contains("<userName>dealer1</userName><password>s3cret</password><userID>" + m_gUser + "</userID>", m_lRequests[0]);
            Assert.False(Requested("FillGroupsClass"));
        }

        [Fact]
        public void QuoteOnTheServerIsWrittenAsItsStandardQuote()
        {
            string[] aOutputs = Run();

            Assert.Equal(new[] { "0", string.Empty }, aOutputs);
            XmlDocument oStandard = new XmlDocument();
            oStandard.Load(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml"));
            Assert.Equal(m_gQuote.ToString(), oStandard.SelectSingleNode("/StandardQuote/QuoteID").InnerText);
            Assert.Equal("Harbor Homes", oStandard.SelectSingleNode("/StandardQuote/ClientName").InnerText);
            Assert.Equal("1900-01-01T12:00:00", oStandard.SelectSingleNode("/StandardQuote/RequestDate").InnerText);
            Assert.Equal(m_gMaster.ToString(), oStandard.SelectSingleNode("/StandardQuote/LineItemMasters/StandardLineItemMaster/LineItemMasterID").InnerText);
            lock (m_lRequests) Assert.Contains(m_lRequests, r => r.Contains("<UpdateQuoteDealerIntegrationFlag ") && r.Contains("<flag>0</flag>"));
        }

        [Fact]
        public void ConfiguredCustomFieldsAreExportedWithTheQuoteAndItsLines()
        {
            new TormeVex.Security.Encryption("<encryption-key>").Encrypt("<BaseCampDealerIntegration><CustomFields><LineItemField1/><QuoteCustomTiny2/></CustomFields></BaseCampDealerIntegration>",
                Path.Combine(m_sClient, QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME));

            Assert.Equal("0", Run()[0]);

            XmlDocument oStandard = new XmlDocument();
            oStandard.Load(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml"));
            Assert.Equal("Oak", oStandard.SelectSingleNode("//StandardLineItem/LineItemCustomFields/AdditionalField[FieldName='LineItemField1']/Value").InnerText);
            Assert.Equal("0", oStandard.SelectSingleNode("/StandardQuote/QuoteCustomFields/AdditionalField[FieldName='QuoteCustomTiny2']/Value").InnerText);
        }

        [Fact]
        public void AnotherMajorVersionOnTheServerNeedsAnUpdateAndNoVersionsIsAnError()
        {
            Reply("GetApplicationVersions", "Success", Versions("4.0.0.0"));
            Assert.Equal("3", Run()[0]);
            Assert.False(Requested("GetQuoteFromServerUpdatesOnly"));

            Reply("GetApplicationVersions", "Success", "<versions />");
            Assert.Equal("2", Run()[0]);
        }

        [Fact]
        public void QuoteMissingOnTheServerIsReported()
        {
            Reply("GetQuoteFromServerUpdatesOnly", "QuoteInvalid", "<quoteSerialization /><quoteHeaderXML /><log />");

            Assert.Equal("4", Run()[0]);
        }

        [Fact]
        public void OnDemandQuoteOfAnotherUserNeedsItsClientAndImportAllQuotes()
        {
            WriteInputs("ForOnDemand=\"true\"");
            Reply("GetClientsForUser", "Success", "<clients><NameGUID><ID>" + Guid.NewGuid() + "</ID><Name>Other</Name></NameGUID></clients>");
            Assert.Equal("6", Run()[0]);

            Reply("GetClientsForUser", "Success", "<clients><NameGUID><ID>" + m_gClient + "</ID><Name>Harbor Homes</Name></NameGUID></clients>");
            Assert.Equal("7", Run()[0]);

            // The right may come from the user's group: its security is merged with the user's.
            Reply("FillGroupsClass", "Success", "<groupSecurityXMLs><string>&lt;ZALDETIASecurity&gt;&lt;ImportAllQuotes value=\"1\" /&gt;&lt;/ZALDETIASecurity&gt;</string></groupSecurityXMLs>");
            Assert.Equal("0", Run()[0]);
            Assert.False(Requested("UpdateQuoteDealerIntegrationFlag"));
        }

        [Fact]
        public void FailedStrayInfoOrImportFlagStopsTheExport()
        {
            Reply("UpdateQuoteDealerIntegrationFlag", "QuoteLocked", "<error>locked</error>");
            Assert.Equal("9", Run()[0]);

            Reply("GetBaseCampDealerIntegrationStrayInfo", "ServerError", "<output />");
            Assert.Equal("8", Run()[0]);
        }

        static void DeleteCopies()
        {
            foreach (string sFile in new[] { "Outputs.xml", "StandardQuoteSerialization.xml", "BraberenIP.config", "FENMERO_App.ver", QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME })
            {
                File.Delete(Path.Combine(ProgramFolder, sFile));
            }
        }

        public void Dispose()
        {
            m_oServer.Close();
            DeleteCopies();
            File.Delete(Path.Combine(ProgramFolder, "Inputs.xml"));
            Directory.Delete(m_sClient, true);
        }
    }
}
