using System;
using System.IO;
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
        readonly string m_sData = Path.Combine(Path.GetTempPath(), "rda-webservices-" + Guid.NewGuid().ToString("N"));
        readonly HttpListener m_oServer;
        readonly RemoteDataAccess m_oRemote;

        public RemoteDataAccessTests()
        {
            int port = SoapService.FreePort();
            Directory.CreateDirectory(Path.Combine(m_sData, "Quotes"));
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
            File.WriteAllText(Path.Combine(m_sData, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            m_oRemote = new RemoteDataAccess(new clsApplicationConfiguration(m_sData), new clsUser { UserID = Guid.NewGuid() });
        }

        /// <summary>The stand-in sends the quote's serialization alone: the header it carries stays the quote's.</summary>
        [Fact]
        public void AQuoteFromTheServerKeepsTheHeaderOfItsSerialization()
        {
            Guid gQuote = Guid.NewGuid();
            clsQuotation oSaved = new clsQuotation { QuotationID = gQuote, ProjectName = "Lake house" };
            oSaved.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<QuoteHeaderData><QuoteHeader Name=\"PO\" Value=\"4711\" /></QuoteHeaderData>" };
            File.WriteAllText(Path.Combine(m_sData, "Quotes", gQuote + ".xml"), oSaved.GetSerialization());
            clsQuotation oQuote = null;
            string sLog = null;

            ReturnCodes eResult = m_oRemote.GetQuoteFromServerUpdatesOnly(gQuote, ref oQuote, ref sLog, true, null,
                new QuoteUnitDrawingComparison().GetSerialization(), new QuoteUnitConfigurationComparison().GetSerialization(), new AttachmentHashCodeList());

            Assert.Equal(ReturnCodes.Success, eResult);
            Assert.Equal("Lake house", oQuote.ProjectName);
            Assert.Equal(oSaved.QuoteHeader.QuoteHeaderXML, oQuote.QuoteHeader.QuoteHeaderXML);
        }

        public void Dispose()
        {
            m_oServer.Stop();
            Directory.Delete(m_sData, true);
        }
    }
}
