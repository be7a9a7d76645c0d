using TormeVex.Quotation;
using Xunit;

namespace TormeVex.Tests
{
    public class QuoteSerializationRoundTripTests
    {
        [Fact]
        public void AQuoteBackFromTheServerKeepsItsExtraFieldsAndItsLinesExtraFields()
        {
            // The upload sends the quote's serialization, the download (DaltaRix's DownloadQuote) loads it again and
            // saves it locally: SolvaNor reads the original submission time from the quote's field 10, BrataTec and GarvaFen the
            // delayed release flags from its field 6 and the deferred screen marker from a line item's field 11.
            clsQuotation quote = new clsQuotation { QuotationID = System.Guid.NewGuid() };
            quote.ExtraFields[(int)clsQuotation.QuoteExtraFieldsIndexes.QuoteExcludesDelayedScreenLineItems] = "4";
            quote.ExtraFields[9] = "12/16/2026 10:30:00";
            clsLineItemMaster line = new clsLineItemMaster();
            line.AddLineItem(new clsLineItem());
            line.LineItems[0].ExtraFields[(int)clsLineItem.LineExtraFieldsIndexes.LineItemIsDeferred] = "DS";
            quote.AddLineItemMaster(line);

            clsQuotation back = new clsQuotation();
            back.LoadSerialization(quote.GetSerialization());

            Assert.Equal(("4", "12/16/2026 10:30:00"), (back.ExtraFields[5], back.ExtraFields[9]));
            Assert.Equal("DS", back.LineItemMasters[0].LineItems[0].ExtraFields[10]);
        }

        [Fact]
        public void AServiceOrderReopenedKeepsItsSpecialHeaderData()
        {
            // BrataTec dates a service order by its special header data "EffectiveDate" and saves it (the local store and
            // the order send its serialization); ZALDETIA.CallOldParadigm configures its lines at that date when it is opened again.
            clsQuotation serviceOrder = new clsQuotation { QuotationID = System.Guid.NewGuid() };
            serviceOrder.SetSpecialHeaderDataDate("EffectiveDate", new System.DateTime(2026, 3, 2));
            serviceOrder.SetSpecialHeaderData("Delay", "Screen only");

            clsQuotation reopened = new clsQuotation();
            reopened.LoadSerialization(serviceOrder.GetSerialization());

            Assert.Equal((new System.DateTime(2026, 3, 2), "Screen only"), (reopened.GetSpecialHeaderDataDate("EffectiveDate"), reopened.GetSpecialHeaderData("Delay")));
        }

        [Fact]
        public void ALineInsertedAtALockedNumberKeepsItWhenTheReopenedQuoteIsRenumbered()
        {
            // ZALDETIA.UpdatePK's incremental insert locks the number it gives a line (6 after 3); the quote is saved, opened again
            // and renumbered at the next edit, which keeps a locked number.
            clsQuotation quote = new clsQuotation { QuotationID = System.Guid.NewGuid() };
            foreach (int number in new[] { 1, 2, 3, 6 })
                quote.AddLineItemMaster(new clsLineItemMaster(number) { NumberLocked = number == 6 });

            clsQuotation reopened = new clsQuotation();
            reopened.LoadSerialization(quote.GetSerialization());
            reopened.ResetLineItemMasterNumber();

            Assert.Equal(6, reopened.LineItemMasters[3].Number);
        }

        [Fact]
        public void ALineItemKeepsItsPlaceInItsUnitGroupThroughTheLocalStore()
        {
            // The configurator numbers each line item by its unit's place in the group (LineItemOrder); BrataTec makes a
            // deferred screen service order line only from the item at place 1 of a quote loaded from the local store.
            clsQuotation quote = new clsQuotation { QuotationID = System.Guid.NewGuid() };
            clsLineItemMaster line = new clsLineItemMaster();
            line.AddLineItem(new clsLineItem { LineItemOrder = 1 });
            line.AddLineItem(new clsLineItem { LineItemOrder = 2 });
            quote.AddLineItemMaster(line);

            clsQuotation loaded = new clsQuotation();
            loaded.LoadSerialization(quote.GetSerialization());

            Assert.Equal(new[] { 1, 2 }, loaded.LineItemMasters[0].LineItems.ConvertAll(item => item.LineItemOrder));
        }

        [Fact]
        public void AReturnLineOfAReopenedServiceOrderStillPointsAtTheLineItReturns()
        {
            // A service order's line points at its parent's line (CreateChildQuote); ZALDETIA.UpdatePK marks it a return line when its
            // quantity is negative, and on deleting it from the reopened quote clears the parent line's return flag
            // only for a return line that names its source line and line items.
            clsQuotation parent = new clsQuotation { QuotationID = System.Guid.NewGuid() };
            clsLineItemMaster line = new clsLineItemMaster();
            line.AddLineItem(new clsLineItem());
            parent.AddLineItemMaster(line);
            clsQuotation serviceOrder = parent.CreateChildQuote(ChildQuoteTypes.ServiceOrder, false);
            serviceOrder.LineItemMasters[0].ReturnLIM = ReturnLIMTypes.ReturnLIM;

            clsQuotation reopened = new clsQuotation();
            reopened.LoadSerialization(serviceOrder.GetSerialization());

            clsLineItemMaster returned = reopened.LineItemMasters[0];
            Assert.Equal((ReturnLIMTypes.ReturnLIM, line.LineItemMasterID, line.LineItems[0].LineItemID),
                (returned.ReturnLIM, returned.SourceLineItemMaster, returned.LineItems[0].SourceLineItem));
        }
    }
}
