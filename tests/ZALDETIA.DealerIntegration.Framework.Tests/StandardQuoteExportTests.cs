/*
 * Runs the dealer integration program's Main in the same process, against a local HTTP web service
 * whose data comes from files in a temp folder, then reads the standard quote XML that Main writes
 * beside itself. The constructor starts the service on a free port. It then writes the client
 * folder's server config and version file, the service's version, application, user and quote
 * files, and Inputs.xml. Run sends the user name and password over a named pipe from a background
 * thread while Main runs. Dispose closes the service and deletes the files and folders the test
 * created.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using TormeVex.Quotation;
using WeltaRia.BaseCampDealerIntegration;
using Xunit;

namespace ZALDETIA.DealerIntegration.Framework.Tests
{
    /// <summary>
    /// The dealer integration program (WeltaRia.BaseCampDealerIntegration) writes the standard quote of a quote on the web services' stand-in:
    /// a client folder whose BraberenIP.config points at the stand-in, the credentials on a named pipe, Inputs.xml
    /// beside the program; the stand-in holds the user dealer1 (password s3cret), its client, the server's version and the quote.
    /// </summary>
    public class StandardQuoteExportTests : IDisposable
    {
        /// <summary>
        /// Inputs.xml is written to this folder and the result is read from it, so every test in
        /// this class shares these files.
        /// </summary>
        static readonly string ProgramFolder = Path.GetDirectoryName(typeof(Program).Assembly.Location);
        /// <summary>
        /// GUID suffixes without dashes keep each instance's client folder and service folder
        /// apart.
        /// </summary>
        readonly string m_sClient = Path.Combine(Path.GetTempPath(), "difw-client-" + Guid.NewGuid().ToString("N"));
        readonly string m_sData = Path.Combine(Path.GetTempPath(), "difw-webservices-" + Guid.NewGuid().ToString("N"));
        readonly HttpListener m_oServer;

        public StandardQuoteExportTests()
        {
            int port = SoapService.FreePort();
            Directory.CreateDirectory(Path.Combine(m_sData, "Braberen"));
            Directory.CreateDirectory(Path.Combine(m_sData, "Quotes"));
            // Start returns the listener, which is kept so Dispose can close it; the Braberen and
            // Quotes folders are made first because files are written into them below.
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
            Directory.CreateDirectory(m_sClient);
            // The config gives the program this service's address on the chosen port and the
            // QuoteService path on it.
            File.WriteAllText(Path.Combine(m_sClient, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            // The client's version file and the server's version file hold the same version
            // string.
            File.WriteAllText(Path.Combine(m_sClient, "FENMERO_App.ver"), "3.5.1.0");
            File.WriteAllText(Path.Combine(m_sData, "Braberen", "FENMERO_App.ver"), "3.5.1.0");
            File.WriteAllText(Path.Combine(m_sData, "Applications.xml"), "<Applications><Application Name=\"Braberen\" InstallName=\"ParadigmPlus.exe\" /></Applications>");
            // New GUIDs tie the files together: the user owns the client, and the quote carries
            // that client's ID and is saved under its own ID.
            Guid gUser = Guid.NewGuid(), gQuote = Guid.NewGuid(), gClient = Guid.NewGuid();
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"dealer1\" Password=\"s3cret\" ID=\"" + gUser + "\"><Group Name=\"Dealers\" />"
                + "<Client ID=\"" + gClient + "\" Name=\"Harbor Homes\" /></User></Users>");
            // CurrentDirectory points Main at the client folder, and
            // IncludeLineItemExtraDataFields turns on the export that the test checks.
            File.WriteAllText(Path.Combine(ProgramFolder, "Inputs.xml"), "<Inputs UserID=\"" + gUser + "\" QuoteID=\"" + gQuote + "\" CurrentDirectory=\"" + m_sClient + "\" IncludeLineItemExtraDataFields=\"true\" />");

            clsQuotation oQuote = new clsQuotation { QuotationID = gQuote, ClientID = gClient };
            // One line item master, numbered 1, holds the single line item below.
            clsLineItemMaster oMaster = new clsLineItemMaster { LineItemMasterID = Guid.NewGuid(), Number = 1 };
            // the line's extra data as the configurator stores it: its fields in the first CDATA section of extrafields
            oMaster.LineItems.Add(new clsLineItem { ExtraDataNative = TormeVex.Zip.ZipData("<extradata><extrafields><![CDATA[<extrafields>"
                + "<clsnamevalue><name Value=\"Color\" /><value Value=\"Red\" /></clsnamevalue>"
                + "<clsnamevalue><name Value=\"Finish\" /><value Value=\"Matte\" /></clsnamevalue></extrafields>]]></extrafields></extradata>") });
            oQuote.AddLineItemMaster(oMaster);
            // The quote is saved under Quotes as its ID followed by .xml, in the quote's own
            // serialization.
            File.WriteAllText(Path.Combine(m_sData, "Quotes", gQuote + ".xml"), oQuote.GetSerialization());
        }

        /// <summary>Runs Main with the credentials on a fresh pipe; returns the standard quote it wrote.</summary>
        XmlDocument Run()
        {
            // A new pipe name for each run keeps a server left over from an earlier run from
            // answering.
            string sPipe = "difw-" + Guid.NewGuid().ToString("N");
            // The writer runs on its own thread because WaitForConnection blocks until Main
            // connects; IsBackground keeps an unconnected pipe from holding the test process open.
            Thread oCredentials = new Thread(() =>
            {
                using (NamedPipeServerStream oPipe = new NamedPipeServerStream(sPipe, PipeDirection.Out))
                {
                    oPipe.WaitForConnection();
                    // BinaryWriter.Write(string) puts each string's length before it, so the
                    // reader can take the user name and then the password.
                    BinaryWriter oWriter = new BinaryWriter(oPipe, Encoding.UTF8);
                    oWriter.Write("dealer1");
                    oWriter.Write("s3cret");
                    oWriter.Flush();
                }
            }) { IsBackground = true };
            oCredentials.Start();
            // Main's two arguments are the client folder and the pipe name.
            Program.Main(new[] { m_sClient, sPipe });
            XmlDocument oStandard = new XmlDocument();
            oStandard.Load(Path.Combine(ProgramFolder, "StandardQuoteSerialization.xml"));
            return oStandard;
        }

        /// <summary>Asked for, the extra data fields the configuration names are read from the line's zipped extra data and exported with it.</summary>
        [Fact]
        public void ConfiguredExtraDataFieldsAreReadFromTheLinesExtraData()
        {
            // The config is written encrypted, under the file name QuoteProcessor uses, and it
            // asks for Color only, so Finish should not be exported.
            new TormeVex.Security.Encryption("<encryption-key>").Encrypt("<BaseCampDealerIntegration><LineItemExtraDataFields><Field>Color</Field></LineItemExtraDataFields></BaseCampDealerIntegration>",
                Path.Combine(m_sClient, QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME));

            XmlDocument oStandard = Run();

            XmlNodeList oFields = oStandard.SelectNodes("//StandardLineItem/LineItemExtraDataFields/AdditionalField");
            // A single AdditionalField, Color with the value Red, shows that the two stored fields
            // are filtered down to the one configured.
            Assert.Equal(1, oFields.Count);
            Assert.Equal("Color", oFields[0]["FieldName"].InnerText);
            Assert.Equal("Red", oFields[0]["Value"].InnerText);
            // The zipped extra data is still exported in ExtraDataNative next to the fields read
            // from it.
            Assert.NotEmpty(oStandard.SelectSingleNode("//StandardLineItem/ExtraDataNative").InnerText);
        }

        public void Dispose()
        {
            // Closing the listener first stops the service before its data folder is deleted.
            m_oServer.Close();
            // File.Delete does nothing for a name that does not exist, so this list may include
            // files that a run never wrote.
            foreach (string sFile in new[] { "Inputs.xml", "Outputs.xml", "StandardQuoteSerialization.xml", "BraberenIP.config", "FENMERO_App.ver", QuoteProcessor.BASE_CAMP_DEALER_INTEGRATION_CONFIG_FILE_NAME })
                File.Delete(Path.Combine(ProgramFolder, sFile));
            Directory.Delete(m_sClient, true);
            Directory.Delete(m_sData, true);
        }
    }
}
