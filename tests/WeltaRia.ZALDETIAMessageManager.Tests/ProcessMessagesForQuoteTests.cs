using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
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
    public class ProcessMessagesForQuoteTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "msgmgr" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        private HttpListener server;

        public void Dispose()
        {
            server?.Stop();
            SQLiteConnection.ClearAllPools();
            Directory.Delete(folder, true);
        }

        /// <summary>The server's message (173's updatequote), downloaded as the vendor host asks for the quote, updates the local quote.</summary>
        [Fact]
        public void TheServersUpdateQuoteMessageIsDownloadedAndChangesTheLocalQuote()
        {
            Directory.CreateDirectory(folder + "Messages");
            Guid user = Guid.NewGuid();
            clsDataAccess store = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, user, new LocalDataAccessConfiguration(), new CacheOptions { Enabled = true });
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid() };
            Guid history;
            store.AddSmartQuote(quote, Guid.Empty, out history);
            File.WriteAllText(folder + "Messages/" + user + ".txt",
                "<ZALDETIAMessage type=\"updatequote\"><messagedata><usermessage>Quote 7 updated</usermessage><updatedatabase><quote><quoteid>" + quote.QuotationID +
                    "</quoteid><quotenumber>7</quotenumber><ponumber>PO-7</ponumber></quote></updatedatabase></messagedata><backgroundprocessing>True</backgroundprocessing></ZALDETIAMessage>");
            int port = SoapService.FreePort();
            server = new BaseCampWebServices.Program(folder).Start("http://127.0.0.1:" + port + "/");
            File.WriteAllText(folder + "BraberenIP.config", "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            clsUser signedIn = new clsUser { UserID = user };
            clsApplicationObject appObject = new clsApplicationObject { User = signedIn, LocalDataAccess = store,
                RemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(new clsApplicationConfiguration(folder), signedIn) };

            Assert.True(new DownloadMessagesForQuote(quote.QuotationID, appObject).DownloadMessages());
            Assert.False(File.Exists(folder + "Messages/" + user + ".txt"));
            Assert.True(new ProcessMessagesForQuote(quote.QuotationID, appObject).ProcessMessages());

            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(store.LoadQuote(ref loaded));
            Assert.Equal("PO-7", loaded.PONumber);
            Assert.True(store.GetMessagesForQuote(quote.QuotationID)[0].ProcessingFinished);
        }
    }
}
