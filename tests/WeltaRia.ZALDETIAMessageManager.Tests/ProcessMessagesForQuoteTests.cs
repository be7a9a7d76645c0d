/*
 * Exercises quote message handling and quote upload against web services started on a free local
 * port and a SQLite store in a temporary folder. The constructor builds the folder, store and
 * server, then writes a config that points the remote server at that port. It ties the signed-in
 * user, the local store and the remote access together in one application object. xUnit makes a
 * new instance per test, so each test has its own folder and user; Dispose stops the server and
 * removes the folder.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace WeltaRia.ZALDETIAMessageManager.Tests
{
    /// <summary>The vendor host's quote messages and upload, against the web services' stand-in and a local store.</summary>
    public class ProcessMessagesForQuoteTests : IDisposable
    {
        /// <summary>
        /// The trailing separator lets every later path be built by plain concatenation; the N
        /// format gives 32 hex digits with no hyphens.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "msgmgr" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        private readonly Guid user = Guid.NewGuid();
        private readonly HttpListener server;
        private readonly clsDataAccess store;
        private readonly clsApplicationObject appObject;

        public ProcessMessagesForQuoteTests()
        {
            Directory.CreateDirectory(folder + "Messages");
            // The database file lives in the test folder, so Dispose removes it along with
            // everything else.
            store = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, user, new LocalDataAccessConfiguration(), new CacheOptions { Enabled = true });
            int port = SoapService.FreePort();
            server = new BaseCampWebServices.Program(folder).Start("http://127.0.0.1:" + port + "/");
            // Written once the port is known and before the application configuration is built
            // from the same folder, so the remote data access gets this server's address.
            File.WriteAllText(folder + "BraberenIP.config", "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            clsUser signedIn = new clsUser { UserID = user };
            appObject = new clsApplicationObject { User = signedIn, LocalDataAccess = store,
                RemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(new clsApplicationConfiguration(folder), signedIn) };
        }

        public void Dispose()
        {
            server.Stop();
            // Pooled SQLite connections can keep the database file open; clearing them lets the
            // recursive delete below remove it.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(folder, true);
        }

        /// <summary>The server's message (ZALDETIA.RemoteDataAccessSQL's updatequote), downloaded as the vendor host asks for the quote, updates the local quote.</summary>
        [Fact]
        public void TheServersUpdateQuoteMessageIsDownloadedAndChangesTheLocalQuote()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid() };
            Guid history;
            store.AddSmartQuote(quote, Guid.Empty, out history);
            // The message file is named after the signed-in user's ID; it carries the quote's ID
            // with quote number 7 and PO number PO-7.
            File.WriteAllText(folder + "Messages/" + user + ".txt",
                "<ZALDETIAMessage type=\"updatequote\"><messagedata><usermessage>Quote 7 updated</usermessage><updatedatabase><quote><quoteid>" + quote.QuotationID +
                    "</quoteid><quotenumber>7</quotenumber><ponumber>PO-7</ponumber></quote></updatedatabase></messagedata><backgroundprocessing>True</backgroundprocessing></ZALDETIAMessage>");

            Assert.True(new DownloadMessagesForQuote(quote.QuotationID, appObject).DownloadMessages());
            // The download takes the message and removes the user's file.
            Assert.False(File.Exists(folder + "Messages/" + user + ".txt"));
            Assert.True(new ProcessMessagesForQuote(quote.QuotationID, appObject).ProcessMessages());
            // A processed message is not applied again: nothing changes the second time.
            Assert.False(new ProcessMessagesForQuote(quote.QuotationID, appObject).ProcessMessages());

            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(store.LoadQuote(ref loaded));
            Assert.Equal("PO-7", loaded.PONumber);
            Assert.True(store.GetMessagesForQuote(quote.QuotationID)[0].ProcessingFinished);
        }

        /// <summary>An upload the server refuses (it knows no such user) is reported, and the quote stays changed on this machine.</summary>
        [Fact]
        public void AnUploadTheServerRefusesIsReportedAndTheQuoteStaysChanged()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house" };
            store.AddSmartQuote(quote, user, false, LocalQuoteDirtyBit.Changed);
            using (UploadQuoteThread upload = new UploadQuoteThread(appObject, null))
            {
                // DoProcessQuote returns false, and ErrorMessages holds exactly one entry built
                // from the quote ID and the server's reason.
                Assert.False(upload.DoProcessQuote(quote.QuotationID, true));
                Assert.Equal("The server refused quote " + quote.QuotationID + ": BadUserID", upload.ErrorMessages.Single());
            }
            // The dirty bit set when the quote was added is still Changed after the failed upload.
            Assert.Equal(LocalQuoteDirtyBit.Changed, store.GetQuoteDirtyBit(quote.QuotationID));
        }
    }
}
