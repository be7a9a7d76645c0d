/*
 * Runs the dealer integration program end to end against an in-process SOAP web service and checks
 * the return codes and files it writes. Each test instance creates two temporary folders: a data
 * folder that the service reads users, versions and quotes from, and a client folder whose config
 * names the service's port. Run serves the user name and password on a fresh named pipe from a
 * background thread, calls Program.Main with the client folder and the pipe name, and reads
 * Outputs.xml. Inputs.xml, Outputs.xml and the program's copied files share one folder beside the
 * assembly, so test parallelization is disabled and Dispose removes them.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Net;
using System.Net.Sockets;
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
    /// the quote service at the web services' stand-in, the credentials on a named pipe, Inputs.xml beside
    /// the program; then reads Outputs.xml. The stand-in's data folder holds the user dealer1 (password
    /// s3cret) with its group and client, the server's application version and the quote.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        /// <summary>
        /// Every test reads and writes its fixed file names in this folder, which is why tests in
        /// this assembly must not run in parallel.
        /// </summary>
        static readonly string ProgramFolder = Path.GetDirectoryName(typeof(Program).Assembly.Location);
        /// <summary>
        /// Each instance gets folders with unique names, so a run that failed before Dispose leaves
        /// nothing in the next run's way.
        /// </summary>
        readonly string m_sClient = Path.Combine(Path.GetTempPath(), "bcdi-program-" + Guid.NewGuid().ToString("N"));
        readonly string m_sData = Path.Combine(Path.GetTempPath(), "bcdi-webservices-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// These IDs tie the files together: m_gClient is both the quote's ClientID and the user's
        /// client, and m_gUser and m_gQuote go into Inputs.xml and the server's file names.
        /// </summary>
        readonly Guid m_gUser = Guid.NewGuid();
        readonly Guid m_gQuote = Guid.NewGuid();
        readonly Guid m_gClient = Guid.NewGuid();
        readonly Guid m_gMaster = Guid.NewGuid();
        readonly HttpListener m_oServer;

        public ProgramTests()
        {
            // The port is chosen before the server starts because the client config written below
            // must name the same port.
            int port = SoapService.FreePort();
            // The subfolders exist before Start, because the service reads the server version file
            // and the quote files from them.
            Directory.CreateDirectory(Path.Combine(m_sData, "Braberen"));
            Directory.CreateDirectory(Path.Combine(m_sData, "Quotes"));
            // The listener is kept only so Dispose can close it.
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
            Directory.CreateDirectory(m_sClient);
            File.WriteAllText(Path.Combine(m_sClient, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");

            // By default the user owns the quote's client and its group has no security entries;
            // individual tests rewrite Users.xml to change this.
            WriteUsers("<Client ID=\"" + m_gClient + "\" Name=\"Harbor Homes\" />", "");
            File.WriteAllText(Path.Combine(m_sData, "Applications.xml"), "<Applications><Application Name=\"Braberen\" InstallName=\"ParadigmPlus.exe\" /></Applications>");
            // The server's version has the same major number as the client's version written by
            // WriteInputs, so the version check passes unless a test changes it.
            File.WriteAllText(Path.Combine(m_sData, "Braberen", "FENMERO_App.ver"), "3.5.1.0");
            clsQuotation oQuote = new clsQuotation { QuotationID = m_gQuote, ClientID = m_gClient, ProjectName = "Lake house" };
            clsLineItemMaster oMaster = new clsLineItemMaster { LineItemMasterID = m_gMaster, Number = 1 };
            clsLineItem oLine = new clsLineItem();
            // The first extra field's "Oak" is what the custom field test expects to see exported
            // as LineItemField1.
            oLine.ExtraFields[0] = "Oak";
            oMaster.LineItems.Add(oLine);
            oQuote.AddLineItemMaster(oMaster);
            File.WriteAllText(QuoteFile, oQuote.GetSerialization());
            WriteInputs("");
        }

        string QuoteFile
        {
            get { return Path.Combine(m_sData, "Quotes", m_gQuote + ".xml"); }
        }

        /// <summary>The stand-in's user dealer1 with these clients and its group's security.</summary>
        void WriteUsers(string sClients, string sGroupSecurity)
        {
            // sGroupSecurity goes inside the Group element and sClients follows the group inside
            // User; an empty sClients leaves the user with no client at all.
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"dealer1\" Password=\"s3cret\" ID=\"" + m_gUser + "\"><Group Name=\"Dealers\">"
                + sGroupSecurity + "</Group>" + sClients + "</User></Users>");
        }

        void WriteInputs(string sMoreAttributes)
        {
            // sMoreAttributes is inserted verbatim, so it must be well-formed attribute text or
            // empty.
            File.WriteAllText(Path.Combine(ProgramFolder, "Inputs.xml"), "<Inputs UserID=\"" + m_gUser + "\" QuoteID=\"" + m_gQuote
                + "\" CurrentDirectory=\"" + m_sClient + "\" " + sMoreAttributes + " />");
            // The client's version file is written with each Inputs.xml; DeleteCopies removes the
            // program folder's file of the same name, so a fresh run copies it again.
            File.WriteAllText(Path.Combine(m_sClient, "FENMERO_App.ver"), "3.5.1.0");
        }

        /// <summary>The dealer integration flags the server was asked to set.</summary>
        string RemoteLog()
        {
            string sLog = Path.Combine(m_sData, "Remote.log");
            // A missing log is read as empty, so a test can assert that no flag update was
            // requested.
            return File.Exists(sLog) ? File.ReadAllText(sLog) : string.Empty;
        }

        /// <summary>
        /// Runs Main with a credentials server on a fresh pipe; returns Outputs.xml's ReturnCode and Error.
        /// The files the program copies from the client folder are removed first, as in a fresh folder,
        /// unless a run after another is asked for.
        /// </summary>
        string[] Run(string sPassword = "s3cret", bool bFreshFolder = true)
        {
            // With bFreshFolder false the previous run's copies stay in place, which exercises a
            // run that finds them already present.
            if (bFreshFolder)
            {
                DeleteCopies();
            }
            // Each run uses a new pipe name, so a server thread from an earlier run that is still
            // waiting cannot take this run's connection.
            string sPipe = "bcdi-" + Guid.NewGuid().ToString("N");
            Thread oCredentials = new Thread(() =>
            {
                using (NamedPipeServerStream oPipe = new NamedPipeServerStream(sPipe, PipeDirection.Out))
                {
                    oPipe.WaitForConnection();
                    // BinaryWriter length-prefixes each UTF-8 string, which lets the reader
                    // separate the name from the password.
                    BinaryWriter oWriter = new BinaryWriter(oPipe, Encoding.UTF8);
                    oWriter.Write("dealer1");
                    oWriter.Write(sPassword);
                    oWriter.Flush();
                }
            }) { IsBackground = true };
            oCredentials.Start();
            Program.Main(new[] { m_sClient, sPipe });
            XmlDocument oOutputs = new XmlDocument();
            oOutputs.Load(Path.Combine(ProgramFolder, "Outputs.xml"));
            // GetAttribute returns an empty string for a missing attribute, which is why tests
            // compare Error with string.Empty.
            return new[] { oOutputs.DocumentElement.GetAttribute("ReturnCode"), oOutputs.DocumentElement.GetAttribute("Error") };
        }

        [Fact]
        public void MissingInputsAreReportedAsAFailure()
        {
            File.Delete(Path.Combine(ProgramFolder, "Inputs.xml"));

            string[] aOutputs = Run();

            // ReturnCode 1 is also what a refused sign-in gives, so only the Error text shows that
            // Inputs.xml was the cause.
            Assert.Equal("1", aOutputs[0]);
            Assert.Contains("Inputs.xml", aOutputs[1]);
        }

        /// <summary>Without its credentials server ID (the second argument) the program ends and writes no Outputs.xml.</summary>
        [Fact]
        public void OneArgumentEndsWithoutOutputs()
        {
            DeleteCopies();

            // DeleteCopies has just removed any earlier Outputs.xml, so its absence here shows
            // that this call wrote none.
            Program.Main(new[] { m_sClient });

            Assert.False(File.Exists(Path.Combine(ProgramFolder, "Outputs.xml")));
        }

        [Fact]
        public void RefusedSignInReportsInvalidCredentialsAndStops()
        {
            string[] aOutputs = Run("wrong");

            Assert.Equal(new[] { "1", string.Empty }, aOutputs);
            // After a refused sign-in, no export file is written and no flag update is requested.
            Assert.False(File.Exists(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml")));
            Assert.Equal(string.Empty, RemoteLog());
        }

        [Fact]
        public void QuoteOnTheServerIsWrittenAsItsStandardQuote()
        {
            clsQuotation oQuote = new clsQuotation();
            // The quote is reloaded, renamed and given the user, then saved back so the server
            // returns the changed version.
            oQuote.LoadSerialization(File.ReadAllText(QuoteFile));
            oQuote.QuotationName = "Kitchen";
            oQuote.PIT.gUserID = m_gUser;
            File.WriteAllText(QuoteFile, oQuote.GetSerialization());
            string[] aOutputs = Run();

            Assert.Equal(new[] { "0", string.Empty }, aOutputs);
            XmlDocument oStandard = new XmlDocument();
            oStandard.Load(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml"));
            Assert.Equal(m_gQuote.ToString(), oStandard.SelectSingleNode("/StandardQuote/QuoteID").InnerText);
            Assert.Equal("Harbor Homes", oStandard.SelectSingleNode("/StandardQuote/ClientName").InnerText);
            Assert.Equal("dealer1", oStandard.SelectSingleNode("/StandardQuote/UserName").InnerText);
            Assert.Equal("Kitchen", oStandard.SelectSingleNode("/StandardQuote/QuoteName").InnerText);
            Assert.Equal(m_gUser.ToString(), oStandard.SelectSingleNode("/StandardQuote/UserID").InnerText);
            // The quote never sets a request date, so this fixed value is the date the export is
            // expected to write.
            Assert.Equal("1900-01-01T12:00:00", oStandard.SelectSingleNode("/StandardQuote/RequestDate").InnerText);
            Assert.Equal(m_gMaster.ToString(), oStandard.SelectSingleNode("/StandardQuote/LineItemMasters/StandardLineItemMaster/LineItemMasterID").InnerText);
            // A successful export also asks the server to set the quote's dealer integration flag
            // to 0.
            Assert.Contains("UpdateQuoteDealerIntegrationFlag userID=" + m_gUser + " quoteID=" + m_gQuote + " flag=0", RemoteLog());

            // The next run finds this run's copies of the client's files beside the program.
            Assert.Equal(new[] { "0", string.Empty }, Run(bFreshFolder: false));
        }

        [Fact]
        public void ConfiguredCustomFieldsAreExportedWithTheQuoteAndItsLines()
        {
            // The integration config is written encrypted into the client folder; the program
            // copies it to its own folder, which is why DeleteCopies lists it.
            new TormeVex.Security.Encryption("<encryption-key>").Encrypt("<BaseCampDealerIntegration><CustomFields><LineItemField1/><QuoteCustomTiny2/></CustomFields></BaseCampDealerIntegration>",
                Path.Combine(m_sClient, QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME));

            Assert.Equal("0", Run()[0]);

            XmlDocument oStandard = new XmlDocument();
            oStandard.Load(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml"));
            Assert.Equal("Oak", oStandard.SelectSingleNode("//StandardLineItem/LineItemCustomFields/AdditionalField[FieldName='LineItemField1']/Value").InnerText);
            // No quote field was set, so QuoteCustomTiny2 is expected to export as "0".
            Assert.Equal("0", oStandard.SelectSingleNode("/StandardQuote/QuoteCustomFields/AdditionalField[FieldName='QuoteCustomTiny2']/Value").InnerText);
        }

        /// <summary>
        /// A legacy configurator's line: its window dimension's option row and its display name row, both
        /// looked up on the server; the server's brand database has no display name (the stand-in serves
        /// none), so that row is left out, as a local lookup gives no row without one.
        /// </summary>
        [Fact]
        public void ADimensionsDisplayNameTheServerLacksIsLeftOutOfTheLinesOptions()
        {
            clsQuotation oQuote = new clsQuotation();
            oQuote.LoadSerialization(File.ReadAllText(QuoteFile));
            clsLineItemMaster oMaster = oQuote.LineItemMasters[0];
            oMaster.ConfiguratorID = new Guid("201891C3-47B7-4B32-926F-68FA57E4834F");
            Guid gWindow = Guid.NewGuid();
            // The window grouping's id equals the line's LineItemID, and the same window id
            // appears under both the grouping and the window set, which links the line to the
            // Width dimension.
            oMaster.UnitConfiguration = "<unitconfiguration><windowgroupings><windowgrouping><id Value='" + oMaster.LineItems[0].LineItemID + "'/><windows><window><id Value='" + gWindow
                + "'/></window></windows></windowgrouping></windowgroupings><windowsets><windowset><id Value='" + Guid.NewGuid() + "'/><wsname Value='WS'/><wsdisplayname Value='Set'/><wsid Value='7'/><windows><window><id Value='" + gWindow
                + "'/><dimensions><dimension><displayname Value='Width'/><visible Value='true'/><value Value='30'/><id Value='" + Guid.NewGuid() + "'/><currentanswerid Value='" + Guid.NewGuid()
                + "'/></dimension></dimensions></window></windows></windowset></windowsets></unitconfiguration>";
            File.WriteAllText(QuoteFile, oQuote.GetSerialization());
            WriteInputs("IncludeLineItemOptions=\"true\"");
            new TormeVex.Security.Encryption("<encryption-key>").Encrypt("<BaseCampDealerIntegration><LineItemOptionsConfiguration IncludeQuestionsData='true' IncludeWindowDimensionsData='true' "
                + "PopulateBackendName='true' LookupDimensionDisplayNameInDB='true'/></BaseCampDealerIntegration>", Path.Combine(m_sClient, QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME));

            Assert.Equal("0", Run()[0]);

            XmlDocument oStandard = new XmlDocument();
            oStandard.Load(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml"));
            // Only the option row is expected; a second row starting with Width would mean the
            // display name row was added even though the server returned no name.
            Assert.Equal(new[] { "Width=30" }, oStandard.SelectNodes("//StandardLineItem/LineItemOptions/LineItemOptionsDatum[starts-with(Question,'Width')]").Cast<XmlElement>()
                .Select(d => d["Question"].InnerText + "=" + d["Answer"].InnerText));
        }

        [Fact]
        public void AnotherMajorVersionOnTheServerNeedsAnUpdateAndNoVersionsIsAnError()
        {
            // A server major version of 4 against the client's 3 gives ReturnCode 3.
            File.WriteAllText(Path.Combine(m_sData, "Braberen", "FENMERO_App.ver"), "4.0.0.0");
            Assert.Equal("3", Run()[0]);

            File.Delete(Path.Combine(m_sData, "Braberen", "FENMERO_App.ver"));
            // With no server version file the code is 2, and neither run requests a flag update.
            Assert.Equal("2", Run()[0]);
            Assert.Equal(string.Empty, RemoteLog());
        }

        [Fact]
        public void QuoteMissingOnTheServerIsReported()
        {
            File.Delete(QuoteFile);

            // With the quote file removed the server has no quote to return, so the code is 4.
            Assert.Equal("4", Run()[0]);
        }

        [Fact]
        public void OnDemandQuoteOfAnotherUserNeedsItsClientAndImportAllQuotes()
        {
            WriteInputs("ForOnDemand=\"true\"");
            WriteUsers("<Client ID=\"" + Guid.NewGuid() + "\" Name=\"Other\" />", "");
            // An on-demand quote whose client is not one of the user's gives code 6.
            Assert.Equal("6", Run()[0]);

            WriteUsers("<Client ID=\"" + m_gClient + "\" Name=\"Harbor Homes\" />", "");
            // Owning the client without the ImportAllQuotes right gives code 7.
            Assert.Equal("7", Run()[0]);

            // The right may come from the user's group: its security is merged with the user's.
            WriteUsers("<Client ID=\"" + m_gClient + "\" Name=\"Harbor Homes\" />", "<ZALDETIASecurity><ImportAllQuotes value=\"1\" /></ZALDETIASecurity>");
            Assert.Equal("0", Run()[0]);
            // A successful on-demand export requests no flag update.
            Assert.Equal(string.Empty, RemoteLog());
        }

        [Fact]
        public void QuoteOfAClientTheServerLacksStopsTheExportAtItsStrayInfo()
        {
            WriteUsers("", "");

            // With no clients for the user, the quote's client cannot be found and the code is 8.
            Assert.Equal("8", Run()[0]);
        }

        static void DeleteCopies()
        {
            foreach (string sFile in new[] { "Outputs.xml", "StandardQuoteSerialization.xml", "BraberenIP.config", "FENMERO_App.ver", QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME })
            {
                // File.Delete does not throw for a missing file, so this is safe to call before
                // any run.
                File.Delete(Path.Combine(ProgramFolder, sFile));
            }
        }

        public void Dispose()
        {
            // The server is closed first, before its data folder is deleted.
            m_oServer.Close();
            DeleteCopies();
            File.Delete(Path.Combine(ProgramFolder, "Inputs.xml"));
            Directory.Delete(m_sClient, true);
            Directory.Delete(m_sData, true);
        }
    }
}
