/*
 * Tests the local store's Messages table and its quote edits. The first test saves three messages,
 * one belonging to another user, and counts and lists those of the store's user. It takes the
 * background message as next, marks it processed, then deletes messages by reason code, by ID and
 * all at once. The second test edits a quote's header through EditQuote and checks the fields load
 * back. It then shows a full EditQuote dropping a removed line and UpdateQuoteDirtyBit setting the
 * Quotes row's DirtyBit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    public class MessagesTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        /// <summary>
        /// Builds a message for the store's user at a fixed day plus one minute per character of
        /// its name, so "Download" is 8 minutes in and "Notice text" 11, giving each message its
        /// own time.
        /// </summary>
        private Message NewMessage(string name, bool background, bool display, int reason = 0)
        {
            return new Message { MessageID = Guid.NewGuid(), UserID = db.UserID, MessageName = name, MessageText = name, MessageDate = new DateTime(2020, 3, 15).AddMinutes(name.Length), BackGroundProcessing = background, DisplayMessageToUser = display, ReasonCode = reason };
        }

        [Fact]
        public void MessagesAreQueuedShownProcessedAndDeleted()
        {
            clsDataAccess access = db.Open();
            Guid quoteID = Guid.NewGuid();
            Message download = NewMessage("Download", true, true, 7);
            // The only message whose text holds quoteID, and the one GetMessagesForQuote returns
            // below.
            download.MessageText = "<Quote>" + quoteID + "</Quote>";
            Message notice = NewMessage("Notice text", false, true);
            Message other = NewMessage("Other", false, true);
            // Another user's message, so the counts and lists below leave it out.
            other.UserID = Guid.NewGuid();
            Assert.True(access.SaveMessages(new List<Message> { download, notice, other }));

            // Two unread, the download and the notice; the other user's message isn't counted.
            Assert.Equal(2, access.GetUnreadMessageCount());
            // The download is a background message not yet processed, so only the notice is
            // displayed.
            Assert.Equal(new[] { "Notice text" }, access.GetDisplayMessages().Select(m => m.MessageName));
            Assert.Equal(download.MessageID, access.GetMessagesForQuote(quoteID).Single().MessageID);
            // The unprocessed background message comes back as next, with its date unchanged.
            Message next = access.GetNextMessage();
            Assert.Equal(download.MessageID, next.MessageID);
            Assert.Equal(download.MessageDate, next.MessageDate);

            // Once processed, the background message is shown and no longer next.
            next.ProcessingFinished = true;
            next.MessageRead = true;
            next.ErrorOccurred = true;
            next.ErrorMessage = "failed";
            Assert.True(access.UpdateMessage(next));
            // With the download processed, no message is left to hand out next.
            Assert.Null(access.GetNextMessage());
            // The count falls from 2 to 1 because the download is now read.
            Assert.Equal(1, access.GetUnreadMessageCount());
            Assert.Equal(new[] { "Notice text", "Download" }, access.GetDisplayMessages().Select(m => m.MessageName));
            Assert.Equal("failed", access.GetDisplayMessages()[1].ErrorMessage);
            // Updating a message that was never saved returns false.
            Assert.False(access.UpdateMessage(NewMessage("Unknown", false, false)));

            // Removes the download (reason 7) and keeps the notice, whose reason is 0.
            access.DeleteLocalMessagesWithReasonCode(7);
            Assert.Equal(new[] { "Notice text" }, access.GetDisplayMessages().Select(m => m.MessageName));
            access.DeleteMessage(notice.MessageID);
            Assert.Empty(access.GetDisplayMessages());
            access.SaveMessages(new List<Message> { notice });
            // Even after this the raw table still holds one row, as the count query below shows,
            // while the unread count is 0.
            access.DeleteAllMessages();
            Assert.Equal(0, access.GetUnreadMessageCount());
            Assert.Equal(1L, db.Execute("SELECT COUNT(*) FROM Messages"));
        }

        [Fact]
        public void EditedQuotesKeepTheirFieldsStatusAndLines()
        {
            clsDataAccess access = db.Open();
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ClientID = Guid.NewGuid() };
            clsLineItemMaster kept = new clsLineItemMaster(), dropped = new clsLineItemMaster();
            quote.AddLineItemMaster(kept);
            quote.AddLineItemMaster(dropped);
            Guid history;
            access.AddSmartQuote(quote, db.UserID, out history);

            clsQuotation header = new clsQuotation { QuotationID = quote.QuotationID };
            // Loads only the header; after the changes it is saved with EditQuote(header, false),
            // and the load below still finds both lines.
            access.LoadQuoteWithoutLineInformation(ref header);
            header.Status = (QuoteStatus)3;
            header.PONumber = "PO-7";
            header.BookDate = new DateTime(2020, 3, 15, 14, 30, 5);
            header.TotalSalesTax = 12.5;
            header.ExtraFields[1] = "second";
            header.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<Header/>" };
            Assert.True(access.EditQuote(header, false));

            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(access.LoadQuote(ref loaded));
            // Compares the seven values in two arrays; ClientID is the one given to AddSmartQuote,
            // untouched by the header edit.
            Assert.Equal(new object[] { (QuoteStatus)3, "PO-7", header.BookDate, 12.5, "second", "<Header/>", quote.ClientID },
                new object[] { loaded.Status, loaded.PONumber, loaded.BookDate, loaded.TotalSalesTax, loaded.ExtraFields[1], loaded.QuoteHeader.QuoteHeaderXML, loaded.ClientID });
            Assert.Equal(2, loaded.LineItemMasterCount());
            Assert.Equal((QuoteStatus)3, access.GetQuoteStatus(quote.QuotationID));
            // An ID with no row gives QuoteStatus.Nothing.
            Assert.Equal(QuoteStatus.Nothing, access.GetQuoteStatus(Guid.NewGuid()));

            // A full save deletes the lines the quote no longer holds.
            loaded.LineItemMasters.RemoveAll(m => m.LineItemMasterID == dropped.LineItemMasterID);
            access.EditQuote(loaded);
            clsQuotation reloaded = new clsQuotation { QuotationID = quote.QuotationID };
            access.LoadQuote(ref reloaded);
            Assert.Equal(kept.LineItemMasterID, reloaded.LineItemMasters.Single().LineItemMasterID);
            clsLineItemMaster line = new clsLineItemMaster { LineItemMasterID = dropped.LineItemMasterID };
            // LoadLineItemMaster on the dropped line's ID returns false, so its row is gone from
            // the store, not just from the quote.
            Assert.False(access.LoadLineItemMaster(ref line, quote.QuotationID));

            access.UpdateQuoteDirtyBit(quote.QuotationID, LocalQuoteDirtyBit.ZALDETIASync);
            // Convert.ToInt32 because the scalar comes back as the object SQLite returns, a long
            // as seen in the message count above.
            Assert.Equal((int)LocalQuoteDirtyBit.ZALDETIASync, Convert.ToInt32(db.Execute("SELECT DirtyBit FROM Quotes WHERE QuoteID = ?", quote.QuotationID)));
        }
    }
}
