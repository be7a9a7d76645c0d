/*
 * Saves a quote holding one line item master and one line item through AddSmartQuote, then loads
 * it back by QuotationID into a fresh quote object. It checks that the master's stop type and the
 * item's room, notes, charges, flags, install state, order date, special order state and raw
 * ExtraData XML all survive the round trip.
 */
using System;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>A line item's extra data through the store's save and load of its quote.</summary>
    public class LineExtraDataTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void ASavedLineKeepsItsExtraDataStopTypeChargesNotesFlagsAndStates()
        {
            clsDataAccess access = db.Open();
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Open };
            // StopType is set on the master, not on the line item.
            clsLineItemMaster line = new clsLineItemMaster(1) { StopType = TormeVex.StopTypeEnum.Stop };
            line.LineItems.Add(new clsLineItem { Room = "Kitchen", PKNotes = "Tempered", PackingCharge = 12.5, ManufacturerFreight = 40, IsDoor = true, Installable = Installable.ModifiedInstall,
                OrderDate = new DateTime(2026, 3, 2), specialOrderStatus = SpecialOrderStatus.Approved, SpecialOrderApproval = true,
                ExtraData = "<extradata><extrafields><![CDATA[<clsnamevaluelist/>]]></extrafields></extradata>" });
            quote.AddLineItemMaster(line);
            // This overload takes the user id, false and null; the test checks only that it
            // reports success.
            Assert.True(access.AddSmartQuote(quote, db.UserID, false, null));

            // Only the id is copied, so everything asserted below has to come from the database.
            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(access.LoadQuote(ref loaded));
            Assert.Equal(TormeVex.StopTypeEnum.Stop, loaded.LineItemMasters[0].StopType);
            clsLineItem item = loaded.LineItemMasters[0].LineItems[0];
            Assert.Equal(line.LineItems[0].ExtraData, item.ExtraData);
            Assert.Equal(new object[] { "Kitchen", "Tempered", 12.5, 40.0, true, Installable.ModifiedInstall }, new object[] { item.Room, item.PKNotes, item.PackingCharge, item.ManufacturerFreight, item.IsDoor, item.Installable });
            // Its order date and special order state (the line came back unbooked, unapproved and with no special order status).
            Assert.Equal(new object[] { new DateTime(2026, 3, 2), SpecialOrderStatus.Approved, true }, new object[] { item.OrderDate, item.specialOrderStatus, item.SpecialOrderApproval });
        }
    }
}
