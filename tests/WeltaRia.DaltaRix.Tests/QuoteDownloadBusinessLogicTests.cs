/*
 * Checks that QuoteDownloadBusinessLogic.DownloadQuote copies a quote the local store lacks from a
 * web service into a fresh SQLite store. The test starts an HttpListener-based service on a free
 * local port and writes a serialized quote into its Quotes folder. It points the client
 * configuration at that port and downloads the quote. The listener is stopped in a finally block,
 * so a failed assertion does not leave it running.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Net;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace WeltaRia.DaltaRix.Tests
{
    /// <summary>A quote the local store lacks, downloaded as WeltaRia's SimpleQuoteOperations does, from the web services' stand-in.</summary>
    public class QuoteDownloadBusinessLogicTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "daltarix" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;

        public void Dispose()
        {
            SQLiteConnection.ClearAllPools();
            Directory.Delete(folder, true);
        }

        [Fact]
        public void DownloadQuoteSavesTheServersQuoteLocally()
        {
            // The service finds each quote as Quotes/<quote ID>.xml under the folder it is given;
            // creating this subfolder also creates the test folder.
            Directory.CreateDirectory(folder + "Quotes");
            int port = SoapService.FreePort();
            HttpListener server = new BaseCampWebServices.Program(folder).Start("http://127.0.0.1:" + port + "/");
            try
            {
                // The configuration read from this folder takes the server address and the quote
                // service path from this file, so the port must match the listener's.
                File.WriteAllText(folder + "BraberenIP.config", "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
                // The quote carries a user ID and the two-step type so that both can be checked
                // after the round trip.
                clsQuotation onServer = new clsQuotation(new PersonalInfoTag { gUserID = Guid.NewGuid() }) { QuotationID = Guid.NewGuid(), ProjectName = "Lake house", QuoteType = QuoteTypes.TwoStep };
                onServer.AddLineItemMaster(new clsLineItemMaster { Description = "Casement" });
                File.WriteAllText(folder + "Quotes" + Path.DirectorySeparatorChar + onServer.QuotationID + ".xml", onServer.GetSerialization());
                clsDataAccess store = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.NewGuid(), new LocalDataAccessConfiguration(), new CacheOptions { Enabled = true });
                QuoteDownloadBusinessLogic download = new QuoteDownloadBusinessLogic(new clsApplicationConfiguration(folder), new clsUser { UserID = Guid.NewGuid() }, store, Guid.NewGuid());

                bool twoStep;
                // The flags are passed by position; the out value reports that the downloaded
                // quote is two-step.
                Assert.True(download.DownloadQuote(onServer.QuotationID, out twoStep, true, false, false, false, true, false));
                Assert.True(twoStep);
                clsQuotation loaded = new clsQuotation { QuotationID = onServer.QuotationID };
                Assert.True(store.LoadQuote(ref loaded));
                // Besides the project name and the master's description, the local dirty bit and
                // the quote's user ID must come through.
                Assert.Equal(new object[] { "Lake house", "Casement", LocalQuoteDirtyBit.ZALDETIASync, onServer.PIT.gUserID },
                    new object[] { loaded.ProjectName, loaded.LineItemMasters[0].Description, store.GetQuoteDirtyBit(onServer.QuotationID), loaded.PIT.gUserID });

                // An ID with no quote file on the server makes DownloadQuote return false rather
                // than throw.
                Assert.False(download.DownloadQuote(Guid.NewGuid(), out twoStep, true, false, false, false, true, false));
            }
            finally
            {
                server.Stop();
            }
        }
    }
}
