using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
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

        public void Dispose()
        {
            SQLiteConnection.ClearAllPools();
            Directory.Delete(folder, true);
        }

        /// <summary>A downloaded message, as the server writes it (173's updatequote), updates the local quote.</summary>
        [Fact]
        public void TheServersUpdateQuoteMessageChangesTheLocalQuote()
        {
            Directory.CreateDirectory(folder);
            Guid user = Guid.NewGuid();
            clsDataAccess store = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, user, new LocalDataAccessConfiguration(), new CacheOptions { Enabled = true });
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid() };
            Guid history;
            store.AddSmartQuote(quote, Guid.Empty, out history);
            store.SaveMessages(new List<Message> { new Message { MessageID = Guid.NewGuid(), UserID = user, MessageDate = DateTime.Now, BackGroundProcessing = true,
                MessageText = "<ZALDETIAMessage type=\"updatequote\"><messagedata><usermessage>Quote 7 updated</usermessage><updatedatabase><quote><quoteid>" + quote.QuotationID +
                    "</quoteid><quotenumber>7</quotenumber><ponumber>PO-7</ponumber></quote></updatedatabase></messagedata><backgroundprocessing>True</backgroundprocessing></ZALDETIAMessage>" } });

            clsApplicationObject appObject = new clsApplicationObject { User = new clsUser(), LocalDataAccess = store };
            Assert.True(new ProcessMessagesForQuote(quote.QuotationID, appObject).ProcessMessages());

            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(store.LoadQuote(ref loaded));
            Assert.Equal("PO-7", loaded.PONumber);
            Assert.True(store.GetMessagesForQuote(quote.QuotationID)[0].ProcessingFinished);
        }
    }
}
