/*
 * Runs ThreadManager against a local SQLite store and a BaseCampWebServices listener on a free
 * local port. Both sit over one temporary folder per test, which also holds Users.xml, the
 * Messages folder and the Quotes folder where uploaded quotes land. SignedIn writes a
 * BraberenIP.config pointing at that listener with the test's settings and security values, and
 * builds the application object; Initialized calls Initialize before any test creates threads.
 * CreateAllThreads returns the chosen threads as flags, and StartThreads starts the subset that a
 * mask keeps. Dispose closes the listener, releases pooled SQLite connections and deletes the
 * folder.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Net;
using System.Threading;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using WeltaRia.ThreadManager;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace WeltaRia.ThreadManager.Tests
{
    /// <summary>
    /// The client's background threads as ParadigmPlus starts them, over a local store and the web
    /// services' stand-in, which keeps the user (Users.xml), its waiting messages (Messages/) and the
    /// uploaded quotes (Quotes/).
    /// </summary>
    public class ThreadManagerTests : IDisposable
    {
        /// <summary>
        /// The folder of the ThreadManager assembly, where Braberen.mdb is opened and the download
        /// thread writes its log.
        /// </summary>
        private static readonly string AppFolder = Path.GetDirectoryName(typeof(WeltaRia.ThreadManager.ThreadManager).Assembly.Location);
        /// <summary>
        /// Ends with a separator so the tests can build paths by plain string concatenation.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "threads" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        private readonly Guid user = Guid.NewGuid();
        private readonly int port = SoapService.FreePort();
        private readonly HttpListener server;
        private readonly clsDataAccess store;

        public ThreadManagerTests()
        {
            Directory.CreateDirectory(folder + "Messages");
            store = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, user, new LocalDataAccessConfiguration(), new CacheOptions { Enabled = true });
            // HttpListener prefixes must end with a slash.
            server = new BaseCampWebServices.Program(folder).Start("http://127.0.0.1:" + port + "/");
            // The user's ID matches the one the store and the signed-in user carry, so the server
            // knows this user.
            File.WriteAllText(folder + "Users.xml", "<Users><User Name=\"demo\" Password=\"s3cret\" ID=\"" + user + "\" /></Users>");
            // The client folder's local database, on which the threads get their own connection.
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + Path.Combine(AppFolder, "Braberen.mdb")))
                connection.Open();
        }

        public void Dispose()
        {
            server.Close();
            // Pooled connections keep the database file open, which would make the folder deletion
            // fail.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(folder, true);
        }

        private clsApplicationObject SignedIn(string settings, string security, bool manufacturer)
        {
            // The settings argument is pasted in as raw attributes of the settings element, and
            // the security string as child elements of ZALDETIASecurity.
            File.WriteAllText(folder + "BraberenIP.config", "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" />"
                + "<settings " + settings + " /></config>");
            clsUser signedIn = new clsUser { UserID = user, Manufacturer = manufacturer, SecurityXML = "<ZALDETIASecurity>" + security + "</ZALDETIASecurity>" };
            clsApplicationConfiguration config = new clsApplicationConfiguration(folder);
            // The same store serves as both the local and the general data access.
            return new clsApplicationObject { AppConfig = config, AppPath = folder, User = signedIn, LocalDataAccess = store, DataAccess = store,
                RemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(config, signedIn) };
        }

        private static WeltaRia.ThreadManager.ThreadManager Initialized(clsApplicationObject appObject)
        {
            WeltaRia.ThreadManager.ThreadManager manager = new WeltaRia.ThreadManager.ThreadManager(appObject, null);
            manager.Initialize();
            return manager;
        }

        [Fact]
        public void ALocalUserGetsTheThreadsItsConfigurationAndSecurityChoose()
        {
            WeltaRia.ThreadManager.ThreadManager manager = Initialized(SignedIn("AutoUploadQuotes=\"True\" DeleteExternalQuotesOnThread=\"True\" AllowDataCaching=\"True\"", "", false));
            // The clean-up thread hands these two on to the client's handlers.
            manager.ContactsChanged += (sender, e) => { };
            manager.DownloadQuote += (quoteID, suppressMessage, loadAllLines, useQuoteCache, suppressErrorMessage) => { };
            // Translations, message download and message processing are chosen here and in the
            // next case. These settings add upload, caching and deleting local quotes, and with no
            // security values, unread-message count and performance data are added too.
            Assert.Equal(BraberenBackgroundThreads.LoadTranslationsData | BraberenBackgroundThreads.DownloadMessages | BraberenBackgroundThreads.UploadQuotes
                | BraberenBackgroundThreads.CacheQuotes | BraberenBackgroundThreads.DeleteLocalQuotes | BraberenBackgroundThreads.ProcessMessages
                | BraberenBackgroundThreads.DisplayUnreadMessageCount | BraberenBackgroundThreads.PerformanceData, manager.CreateAllThreads());
            manager.Dispose();

            // PreLoadConfiguratorData adds Preload, and with HideMessaging and
            // TurnOffPerformanceData set, the unread-count and performance-data threads drop out.
            // Without the first case's settings, the upload, cache and delete threads are gone as
            // well.
            manager = Initialized(SignedIn("PreLoadConfiguratorData=\"True\"", "<HideMessaging value=\"1\" /><TurnOffPerformanceData value=\"1\" />", false));
            Assert.Equal(BraberenBackgroundThreads.Preload | BraberenBackgroundThreads.LoadTranslationsData | BraberenBackgroundThreads.DownloadMessages
                | BraberenBackgroundThreads.ProcessMessages, manager.CreateAllThreads());
            manager.Dispose();
        }

        [Fact]
        public void AManufacturerGetsNoDownloadUploadCacheOrCleanUpThreads()
        {
            clsApplicationObject appObject = SignedIn("AutoUploadQuotes=\"True\" DeleteExternalQuotesOnThread=\"True\" AllowDataCaching=\"True\"", "", true);
            // The manufacturer's messages go through this SQL data access, as the last assertion
            // checks.
            appObject.RemoteDataAccessSQL = new ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL();
            WeltaRia.ThreadManager.ThreadManager manager = Initialized(appObject);
            // Despite the same settings, the manufacturer loses message download, upload, caching
            // and deleting local quotes.
            Assert.Equal(BraberenBackgroundThreads.LoadTranslationsData | BraberenBackgroundThreads.ProcessMessages
                | BraberenBackgroundThreads.DisplayUnreadMessageCount | BraberenBackgroundThreads.PerformanceData, manager.CreateAllThreads());
            Assert.Same(appObject.RemoteDataAccessSQL, manager.MessageDataAccess);
        }

        /// <summary>The server's updatequote message is downloaded and applied by the started threads, which the client hears of; Stop and Abort end them.</summary>
        [Fact]
        public void TheStartedMessageThreadsDownloadAndApplyTheServersMessage()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid() };
            Guid history;
            // The quote is stored locally first so the message has a record to update.
            store.AddSmartQuote(quote, Guid.Empty, out history);
            // The waiting message sits in a file named by the user's ID; it is an updatequote
            // message that sets PONumber PO-7 on the stored quote.
            File.WriteAllText(folder + "Messages/" + user + ".txt",
                "<ZALDETIAMessage type=\"updatequote\"><messagedata><updatedatabase><quote><quoteid>" + quote.QuotationID +
                    "</quoteid><ponumber>PO-7</ponumber></quote></updatedatabase></messagedata></ZALDETIAMessage>");
            WeltaRia.ThreadManager.ThreadManager manager = Initialized(SignedIn("", "", false));
            Guid received = Guid.Empty;
            using (ManualResetEvent processed = new ManualResetEvent(false))
            {
                manager.RecieveMessage += (refresh, quoteID) => { received = quoteID; processed.Set(); };
                // The mask keeps only the download and processing threads from what
                // CreateAllThreads chose.
                manager.StartThreads(manager.CreateAllThreads() & (BraberenBackgroundThreads.DownloadMessages | BraberenBackgroundThreads.ProcessMessages));
                // Waits up to 60 seconds for the handler, and the threads are ended before
                // asserting so that a timeout still stops them.
                bool done = processed.WaitOne(60000);
                manager.StopProcessMessageThread();
                manager.AbortDownloadMessagesThread();
                Assert.True(done);
            }
            Assert.Equal(quote.QuotationID, received);
            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(store.LoadQuote(ref loaded));
            Assert.Equal("PO-7", loaded.PONumber);
            manager.Dispose();
        }

        /// <summary>On closing, the user's changed quote is uploaded once more, and the client hears of it.</summary>
        [Fact]
        public void ClosingUploadsTheChangedQuotes()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectName = "Lake house" };
            // The quote is stored with the Changed dirty bit; after the upload the test expects
            // ZALDETIASync and the quote's XML file in the server's Quotes folder.
            store.AddSmartQuote(quote, user, false, LocalQuoteDirtyBit.Changed);
            WeltaRia.ThreadManager.ThreadManager manager = Initialized(SignedIn("AutoUploadQuotes=\"True\"", "", false));
            manager.CreateAllThreads();
            Guid received = Guid.Empty;
            // The handler is attached before the forced run so the upload's notice is caught.
            manager.RecieveMessage += (refresh, quoteID) => received = quoteID;
            manager.ForceRunUploadQuoteThreadOnClosing();
            manager.Dispose();
            Assert.Equal(quote.QuotationID, received);
            Assert.Equal(LocalQuoteDirtyBit.ZALDETIASync, store.GetQuoteDirtyBit(quote.QuotationID));
            Assert.True(File.Exists(folder + "Quotes/" + quote.QuotationID + ".xml"));
        }

        /// <summary>With the server gone, the download thread's failure goes to its log, and the thread runs on until it is stopped.</summary>
        [Fact]
        public void ADownloadThatCannotReachTheServerIsLoggedAndTheThreadGoesOn()
        {
            string log = Path.Combine(AppFolder, "DownloadMessagesThread.log");
            // Any old log is deleted first so that only this run's failure can end the wait.
            File.Delete(log);
            WeltaRia.ThreadManager.ThreadManager manager = Initialized(SignedIn("", "", false));
            // Stopping the listener makes the download thread's requests fail.
            server.Stop();
            manager.StartThreads(manager.CreateAllThreads() & BraberenBackgroundThreads.DownloadMessages);
            // Polls up to 600 times at 100 ms, about 60 seconds, for the log to appear.
            for (int i = 0; i < 600 && !File.Exists(log); i++)
                Thread.Sleep(100);
            manager.StopDownloadMessagesThread();
            Assert.Contains("could not be downloaded", File.ReadAllText(log));
            manager.Dispose();
        }
    }
}
