using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>
    /// A saved quote's history entry (HistoryXMLCreation): what happened to the quote, and
    /// which header fields changed from the snapshot taken when it was checked out.
    /// </summary>
    public class HistoryTests
    {
        /// <summary>The server database's names for the IDs a quote holds.</summary>
        private class Server : RemoteDataAccessSQL
        {
            public readonly Dictionary<Guid, string> Names = new Dictionary<Guid, string>();
            public override string GetClientName(Guid ClientID) { return Name(ClientID); }
            public override string GetUserName(Guid UserID) { return Name(UserID); }
            public override string GetTwoStepCompanyName(Guid companyID) { return Name(companyID); }
            public override string GetShippingMethodName(Guid shippingMethodID) { return Name(shippingMethodID); }
            public override string GetShippingZoneName(Guid shippingZoneID) { return Name(shippingZoneID); }
            public override string GetPromotionName(int PromotionID) { return string.Empty; }
            public override string GetQuoteNumber(Guid QuoteID) { return Name(QuoteID); }

            private string Name(Guid id)
            {
                string name;
                return Names.TryGetValue(id, out name) ? name : string.Empty;
            }
        }

        private readonly Server m_oServer = new Server { GenerateQuoteHistoryDetail = true };
        private readonly HistoryXMLCreation m_oHistory;

        public HistoryTests()
        {
            m_oHistory = new HistoryXMLCreation(m_oServer, new clsApplicationConfiguration());
        }

        /// <summary>A quote as the server loads it: its text fields read from the row, none null.</summary>
        private static clsQuotation LoadedQuote()
        {
            return new clsQuotation { QuotationID = Guid.NewGuid(), SalesRepCode = "", Lot = "", SpecialOrderApprovalNotes = "" };
        }

        [Fact]
        public void CheckedInQuoteRecordsEachChangedHeaderFieldWithItsOldAndNewValue()
        {
            Guid acme = Guid.NewGuid(), bolt = Guid.NewGuid();
            m_oServer.Names[acme] = "Acme Windows";
            m_oServer.Names[bolt] = "Bolt Doors";
            clsQuotation quote = LoadedQuote();
            quote.ClientID = acme;
            quote.Model = "Lakeside";
            QuoteHistory checkedOut = m_oHistory.CreateQuoteHistoryXML(quote);

            quote.ClientID = bolt;
            quote.Model = "Hillside";
            quote.ExpirationDate = quote.ExpirationDate.AddDays(30);
            HistoryEntry entry = m_oHistory.GenerateQuoteHistory(quote, m_oHistory.CreateQuoteHistoryXML(quote), checkedOut, null);

            Assert.Equal(HistoryAction.HeaderModified, entry.HistoryAction);
            var changes = entry.HistoryEntryDetailHeaderList.SelectMany(h => h.Details.Select(d => new { h.GroupName, d.FieldName, d.OldValue, d.NewValue, d.Handling })).ToList();
            Assert.Equal(3, changes.Count);
            Assert.Contains(new { GroupName = "Client Information", FieldName = "Client", OldValue = "Acme Windows", NewValue = "Bolt Doors", Handling = HistoryDetailHandling.Standard }, changes);
            Assert.Contains(new { GroupName = "Quote Information", FieldName = "Model", OldValue = "Lakeside", NewValue = "Hillside", Handling = HistoryDetailHandling.Standard }, changes);
            Assert.Equal(HistoryDetailHandling.HideDetail, changes.Single(c => c.FieldName == "Expiration Date").Handling);

            // Without detail generation the entry only says what happened.
            m_oServer.GenerateQuoteHistoryDetail = false;
            Assert.Empty(m_oHistory.GenerateQuoteHistory(quote, m_oHistory.CreateQuoteHistoryXML(quote), checkedOut, null).HistoryEntryDetailHeaderList);
        }

        [Fact]
        public void NewQuoteIsCreatedCopiedOrAcceptedAndAnOverrideWins()
        {
            clsQuotation quote = LoadedQuote();
            QuoteHistory history = m_oHistory.CreateQuoteHistoryXML(quote);
            Assert.Equal(HistoryAction.Created, m_oHistory.GenerateQuoteHistory(quote, history, (QuoteHistory)null, null).HistoryAction);

            quote.SourceQuoteID = Guid.NewGuid();
            m_oServer.Names[quote.SourceQuoteID] = "Q-1001";
            HistoryEntry copied = m_oHistory.GenerateQuoteHistory(quote, history, (QuoteHistory)null, null);
            Assert.Equal(HistoryAction.Copied, copied.HistoryAction);
            Assert.Contains("Q-1001", copied.Note);

            // A copy of a quote the server never saved names no number.
            m_oServer.Names.Remove(quote.SourceQuoteID);
            Assert.DoesNotContain("Q-1001", m_oHistory.GenerateQuoteHistory(quote, history, (QuoteHistory)null, null).Note);

            // An alternate quote is new, not a copy.
            quote.IsAlternateQuote = true;
            Assert.Equal(HistoryAction.Created, m_oHistory.GenerateQuoteHistory(quote, history, (QuoteHistory)null, null).HistoryAction);

            quote.Status = QuoteStatus.Accepted;
            Assert.Equal(HistoryAction.Accepted, m_oHistory.GenerateQuoteHistory(quote, history, history, null).HistoryAction);
            Assert.Equal(HistoryAction.Canceled, m_oHistory.GenerateQuoteHistory(quote, history, history, HistoryAction.Canceled).HistoryAction);
        }

        /// <summary>
        /// The quote header XML's fields are compared under their paths (a commission line under its
        /// ID); the fields the quote's own entries already record (ponumber) are not compared again.
        /// </summary>
        [Fact]
        public void HeaderXmlFieldsAreComparedUnderTheirPathsAndRepeatedFieldsAreNot()
        {
            const string header = "<QuoteHeaderXML><CreateByEDI>{0}</CreateByEDI><QuoteHeaderData><QuoteHeader><ponumber value=\"{1}\" /><comment value=\"{2}\" />"
                + "<commission ID=\"1\" SalesRep=\"Ann\" Value=\"{3}\" /><commission ID=\"2\" SalesRep=\"Bob\" Value=\"40\" /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            clsQuotation quote = LoadedQuote();
            quote.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = string.Format(header, "False", "P1", "Rush", "60") };
            QuoteHistory checkedOut = m_oHistory.CreateQuoteHistoryXML(quote);

            quote.QuoteHeader.QuoteHeaderXML = string.Format(header, "True", "P2", "Hold", "55");
            HistoryEntry entry = m_oHistory.GenerateQuoteHistory(quote, m_oHistory.CreateQuoteHistoryXML(quote), checkedOut, null);

            var changes = entry.HistoryEntryDetailHeaderList.SelectMany(h => h.Details.Select(d => d.FieldName + "=" + d.OldValue + ">" + d.NewValue)).ToList();
            Assert.Equal(new[] { "QuoteHeaderXML:CreateByEDI=False>True", "QuoteHeader:comment=Rush>Hold", "QuoteHeader:commission:Ann=60>55" }, changes);
        }

        /// <summary>The plain text fields of a group one level below the header's root are compared each under its own name.</summary>
        [Fact]
        public void HeaderXmlGroupsTextFieldsAreComparedEachUnderItsName()
        {
            const string header = "<QuoteHeaderXML><Delivery><Dock>{0}</Dock><Gate>G1</Gate></Delivery></QuoteHeaderXML>";
            clsQuotation quote = LoadedQuote();
            quote.QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = string.Format(header, "North") };
            QuoteHistory checkedOut = m_oHistory.CreateQuoteHistoryXML(quote);

            quote.QuoteHeader.QuoteHeaderXML = string.Format(header, "South");
            HistoryEntry entry = m_oHistory.GenerateQuoteHistory(quote, m_oHistory.CreateQuoteHistoryXML(quote), checkedOut, null);

            Assert.Equal(new[] { "Delivery:Dock=North>South" }, entry.HistoryEntryDetailHeaderList.SelectMany(h => h.Details.Select(d => d.FieldName + "=" + d.OldValue + ">" + d.NewValue)));
        }

        /// <summary>
        /// A saved master's unit configuration: its attribute XML (as the save writes it) before and
        /// after the edit gives one detail per changed answer, under the unit's number.
        /// </summary>
        [Fact]
        public void ChangedMasterRecordsEachChangedUnitAttribute()
        {
            clsLineItemMaster master = new clsLineItemMaster { LineItemMasterID = Guid.NewGuid() };
            clsLineItem line = new clsLineItem { LineItemID = Guid.NewGuid(), Number = 1 };
            line.ExtraFields[0] = "White";
            master.LineItems.Add(line);
            string oldXml = new AttributeDisplayData(master, Guid.Empty, false, false).GetSerialization(true);
            line.ExtraFields[0] = "Bronze";
            string newXml = new AttributeDisplayData(master, Guid.Empty, false, false).GetSerialization(true);
            m_oServer.GenerateLIHistory = true;

            HistoryEntry entry = m_oHistory.GenerateLineItemMasterHistory(Guid.NewGuid(), Guid.NewGuid(), master, new LineItemMasterHistory(), new LineItemMasterHistory(), null, oldXml, newXml, null, null, null)[0];

            var changes = entry.HistoryEntryDetailHeaderList.SelectMany(h => h.Details.Select(d => d.FieldName + "=" + d.OldValue + ">" + d.NewValue)).ToList();
            Assert.Equal(new[] { "Extra Field 1=White>Bronze" }, changes);
        }

        /// <summary>
        /// A saved line's changed comment and installation charge are recorded under the names the
        /// configuration gives them, WeltaRia.Grille's "Comment/Room" and HistoryXMLCreation's own "Installation" when none does.
        /// </summary>
        [Fact]
        public void ChangedLineRecordsItsCommentAndInstallationChargeUnderTheirDefaultNames()
        {
            clsLineItemMaster master = new clsLineItemMaster { LineItemMasterID = Guid.NewGuid(), NumberForDisplay = 1, LastPKUpdateSkipStatus = "" };
            // A line as the server loads it: its text fields read from the row, none null.
            clsLineItem line = new clsLineItem { LineItemID = Guid.NewGuid(), Number = 1, Room = "Kitchen", PackageSeparate = "", TotalSurtaxAmt = "",
                DealerFreightTaxable = "", DealerHandlingTaxable = "", DealerMiscTaxable = "", SpecialOrderCustomField1 = "", SpecialOrderCustomField2 = "", POLineItem = new clsPOLineItem() };
            master.LineItems.Add(line);
            LineItemMasterHistory checkedOut = m_oHistory.CreateLineItemMasterHistoryXML(master, null, null);
            line.Room = "Bath";
            line.InstallationCharge = 25;
            m_oServer.GenerateLIHistory = true;

            HistoryEntryList entries = m_oHistory.GenerateLineItemMasterHistory(Guid.NewGuid(), Guid.NewGuid(), master, m_oHistory.CreateLineItemMasterHistoryXML(master, null, null), checkedOut, null, null, null, null, null, null);

            var changes = entries.SelectMany(e => e.HistoryEntryDetailHeaderList).SelectMany(h => h.Details.Select(d => d.FieldName + "=" + d.OldValue + ">" + d.NewValue)).ToList();
            Assert.Contains("Comment/Room=Kitchen>Bath", changes);
            Assert.Contains("Installation Charge=0>25", changes);
        }

        /// <summary>
        /// A saved quote's deleted line item masters: one Deleted entry for the master and one for
        /// each of its lines (which the save routes to the line history by their type), none for a
        /// line numbered below zero unless the configuration asks for them.
        /// </summary>
        [Fact]
        public void DeletedMasterRecordsItselfAndEachLineNumberedFromZero()
        {
            clsLineItemMaster master = new clsLineItemMaster { LineItemMasterID = Guid.NewGuid(), NumberForDisplay = 3 };
            master.LineItems.Add(new clsLineItem { LineItemID = Guid.NewGuid(), Number = 1 });
            master.LineItems.Add(new clsLineItem { LineItemID = Guid.NewGuid(), Number = -1 });
            clsQuotation quote = LoadedQuote();
            quote.LineItemMasterListToDelete.Add(master);
            Guid quoteHistoryID = Guid.NewGuid();

            List<HistoryEntryLineItem> entries = m_oHistory.GenerateDeletedLineItemMasterHistory(quote, quoteHistoryID).Cast<HistoryEntryLineItem>().ToList();

            Assert.Equal(new[] { LineItemHistoryTypes.LineItemMaster, LineItemHistoryTypes.LineItem }, entries.Select(e => e.LineItemHistoryType).ToArray());
            Assert.Equal(new[] { master.LineItemMasterID, master.LineItems[0].LineItemID }, entries.Select(e => e.LineItemID).ToArray());
            Assert.All(entries, e => Assert.Equal(HistoryAction.Deleted, e.HistoryAction));
            Assert.All(entries, e => Assert.Equal(quoteHistoryID, e.QuoteHistoryID));
            Assert.Equal(1, entries[1].NewMinorNumber);
            Assert.Equal(3, entries[1].NewMasterNumber);
        }
    }
}
