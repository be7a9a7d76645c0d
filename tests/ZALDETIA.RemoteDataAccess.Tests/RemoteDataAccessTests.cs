/*
 * Runs RemoteDataAccess's client calls against a local HTTP server, so every request really
 * crosses a socket. xUnit makes a new instance per test, so each test gets its own data folder,
 * server and free port. The constructor creates the folder and its Quotes subfolder, starts the
 * server over it, writes BraberenIP.config pointing RemoteServer1 at that port, and only then
 * builds the RemoteDataAccess. Tests put the files the server reads into the folder. Dispose stops
 * the server unless a test already did, then deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.RemoteDataAccess.Tests
{
    /// <summary>The client's quote service calls, against the web services' stand-in.</summary>
    public class RemoteDataAccessTests : IDisposable
    {
        /// <summary>
        /// A GUID in the name keeps instances from sharing a folder.
        /// </summary>
        readonly string m_sData = Path.Combine(Path.GetTempPath(), "rda-webservices-" + Guid.NewGuid().ToString("N"));
        readonly HttpListener m_oServer;
        readonly RemoteDataAccess m_oRemote;

        public RemoteDataAccessTests()
        {
            // The server and the config file below both use the port that FreePort returns.
            int port = SoapService.FreePort();
            Directory.CreateDirectory(Path.Combine(m_sData, "Quotes"));
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
            File.WriteAllText(Path.Combine(m_sData, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            // The configuration object is created only after BraberenIP.config exists in the
            // folder.
            m_oRemote = new RemoteDataAccess(new clsApplicationConfiguration(m_sData), new clsUser { UserID = Guid.NewGuid() });
        }

        /// <summary>The stand-in sends the quote's serialization alone: the header it carries stays the quote's.</summary>
        [Fact]
        public void AQuoteFromTheServerKeepsTheHeaderOfItsSerialization()
        {
            Guid gQuote = Guid.NewGuid();
            clsQuotation oSaved = new clsQuotation { QuotationID = gQuote, ProjectName = "Lake house" };
            oSaved.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<QuoteHeaderData><QuoteHeader Name=\"PO\" Value=\"4711\" /></QuoteHeaderData>" };
            // The quote is stored in the server's Quotes folder under its ID, in the form
            // GetSerialization writes.
            File.WriteAllText(Path.Combine(m_sData, "Quotes", gQuote + ".xml"), oSaved.GetSerialization());
            clsQuotation oQuote = null;
            string sLog = null;

            // The drawing and configuration comparisons and the attachment list are all empty. The
            // quote comes back through the ref parameter, and the log through sLog.
            ReturnCodes eResult = m_oRemote.GetQuoteFromServerUpdatesOnly(gQuote, ref oQuote, ref sLog, true, null,
                new QuoteUnitDrawingComparison().GetSerialization(), new QuoteUnitConfigurationComparison().GetSerialization(), new AttachmentHashCodeList());

            Assert.Equal(ReturnCodes.Success, eResult);
            Assert.Equal("Lake house", oQuote.ProjectName);
            // The header XML survives the round trip unchanged.
            Assert.Equal(oSaved.QuoteHeader.QuoteHeaderXML, oQuote.QuoteHeader.QuoteHeaderXML);
        }

        /// <summary>The dealer integration's legacy line options: the brand's lookups go to the server and come back filled, with the version's backend and display names.</summary>
        [Fact]
        public void ABrandsLookupsComeBackWithItsBackendAndDisplayNames()
        {
            // Brands.xml lists brand 3 with the backend and display names expected back.
            File.WriteAllText(Path.Combine(m_sData, "Brands.xml"), "<Brands><Brand ID=\"3\" BackendName=\"Harbor\" DisplayName=\"Harbor Windows\" /></Brands>");
            var lookups = new BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionDatabaseInfoContext.Local);
            var template = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.Template, 2, 5);
            // One template entry, with an empty data row, is registered in the lookups before the
            // call.
            lookups.AddInfo(template, new System.Data.DataTable().NewRow());
            string[] details = null;

            // Brand 3 and version 12 are sent, and details comes back as version, backend name and
            // display name.
            Assert.Equal(ReturnCodes.Success, m_oRemote.RetrievePPDBBackendInfo(3, 12, lookups, ref details));

            Assert.Equal(new[] { "12", "Harbor", "Harbor Windows" }, details);
            // The template's AnswerOutput comes back as an empty string.
            Assert.Equal(string.Empty, template.AnswerOutput);
        }

        /// <summary>The quote load's second try (SimpleQuoteOperations): any answer of the server counts, none does not.</summary>
        [Fact]
        public void TheServerConnectionIsThereWhileTheServerAnswers()
        {
            // The connection is checked while the server runs, then again after it is stopped.
            // This is why Dispose has to test IsListening before stopping it.
            Assert.True(m_oRemote.HaveServerConnection("/SecureService.asmx"));
            m_oServer.Stop();
            Assert.False(m_oRemote.HaveServerConnection("/SecureService.asmx"));
        }

        /// <summary>CydeTro's shipping notes: the client's notes the service sends, for the signed-in user.</summary>
        [Fact]
        public void AClientsNotesAreReadForTheUser()
        {
            var requests = new System.Collections.Generic.List<string>();
            HttpListener notes;
            // SoapService.Start answers on its own port with the given response and records each
            // request body into requests.
            int port = SoapService.Start(requests, "<FillClientNotesResponse xmlns=\"http://tempuri.org/\"><FillClientNotesResult>Success</FillClientNotesResult>"
                + "<clientNotes><ClientNote><Note>Shipping note: dock 4</Note></ClientNote></clientNotes></FillClientNotesResponse>", out notes);
            // The config is rewritten to the new port before a second RemoteDataAccess is built;
            // m_oRemote, made in the constructor, is not used here.
            File.WriteAllText(Path.Combine(m_sData, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            var user = new clsUser { UserID = Guid.NewGuid() };
            ClientNoteList list = null;

            Assert.Equal(ReturnCodes.Success, new RemoteDataAccess(new clsApplicationConfiguration(m_sData), user).FillClientNotes(ref list, Guid.Empty, Guid.NewGuid()));
            notes.Stop();

            Assert.Equal("Shipping note: dock 4", list.Single().Note);
            // Exactly one request was made, and its body carries the user's ID.
            Assert.Contains("<userID>" + user.UserID + "</userID>", requests.Single());
        }

        public void Dispose()
        {
            // A test may already have stopped the server, so Stop is only called while it is still
            // listening.
            if (m_oServer.IsListening)
                m_oServer.Stop();
            Directory.Delete(m_sData, true);
        }
    }
}
