/*
 * Exercises EditItemShared's line operations on in-memory quotes: deleting, changing quantity,
 * replacing preferences, enforcing the line maximum, adding new lines and finding a number for an
 * incremental insert. Editor writes a settings config into a per-test temp folder and builds the
 * editor with optional user security XML and programming points, so each fact steers behaviour
 * through the attributes it passes. Line builds a master with one WindowAndDoor line item, and
 * Quote wraps lines in a quote in Work status. Facts whose operations raise dialogs run through
 * MessageBoxCloser, which answers them for the test.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.UpdatePK.Tests
{
    public class EditItemSharedTests : IDisposable
    {
        /// <summary>
        /// One folder per test instance. Editor creates it on first use, and Dispose deletes it if
        /// it exists.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(m_sFolder))
                Directory.Delete(m_sFolder, true);
        }

        // The client's configuration from BraberenIP.config, with these settings.
        private EditItemShared Editor(string settings, string security = null, ProgrammingPoints points = null)
        {
            // Each call rewrites the config file and builds a new clsApplicationConfiguration over
            // the folder. A later call with other settings therefore gives an editor of its own,
            // as the maximum-lines fact relies on.
            Directory.CreateDirectory(m_sFolder);
            File.WriteAllText(Path.Combine(m_sFolder, clsApplicationConfiguration.IPConfigFileName), "<config><settings " + settings + " /></config>");
            var appObject = new clsApplicationObject { User = new clsUser { SecurityXML = security }, AppConfig = new clsApplicationConfiguration(m_sFolder) };
            return new EditItemShared(appObject, points ?? new ProgrammingPoints(), null);
        }

        private static clsLineItemMaster Line(int number, float quantity)
        {
            var line = new clsLineItemMaster(number) { Quantity = quantity };
            // The item carries twice the master's quantity with Multiplier 2. This is the ratio
            // the quantity fact expects to be kept: a master of 3 gives an item of 6.
            line.LineItems.Add(new clsLineItem { Quantity = quantity * 2, Multiplier = 2, ConfiguratorType = ConfiguratorTypes.WindowAndDoor });
            return line;
        }

        private static clsQuotation Quote(params clsLineItemMaster[] lines)
        {
            var quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
            quote.LineItemMasters.AddRange(lines);
            return quote;
        }

        [Fact]
        public void DeletingALine_RemovesItAndNumbersTheOthersFromOne()
        {
            // Three lines numbered 1 to 3; the middle one is deleted.
            clsQuotation quote = Quote(Line(1, 1), Line(2, 1), Line(3, 1));
            clsLineItemMaster second = quote.LineItemMasters[1];

            // ResetNumberAfterDelete is switched on, and the remaining lines are expected to be
            // renumbered 1 and 2 rather than keep 1 and 3.
            Editor("ResetNumberAfterDelete=\"true\"").DeleteItem(quote, second, null, 0, out EditItemSharedResults results);

            Assert.DoesNotContain(second, quote.LineItemMasters);
            Assert.Equal(new[] { 1, 2 }, quote.LineItemMasters.Select(line => line.Number));
            // DeletedLines holds the removed line's ID, and the quote must also have been marked
            // dirty and for display.
            Assert.Equal(new[] { second.LineItemMasterID }, results.DeletedLines);
            // Listed for the server's save, which deletes only the lines listed (WeltaRia's SaveQuote).
            Assert.Equal(new[] { second }, quote.LineItemMasterListToDelete);
            Assert.True(results.QuoteSetDirty && results.DisplayQuote);
        }

        /// <summary>
        /// This programming point answers false to LineItemDeleteCanDelete for every line. The
        /// deleted line therefore stays in LineItemMasters.
        /// </summary>
        private class KeepingDeletedLines : ProgrammingPoints
        {
            public override bool LineItemDeleteCanDelete(LineItemMasterRelatedParams param) { return false; }
        }

        [Fact]
        public void ALineDeletedButKeptInTheQuote_IsLeftOutOfItsTotals()
        {
            clsQuotation quote = Quote(Line(1, 1), Line(2, 1));
            foreach (clsLineItemMaster line in quote.LineItemMasters)
                line.LineItems[0].DealerExtendedPrice = line.LineItems[0].CustomerExtendedPrice = 100;
            Directory.CreateDirectory(m_sFolder);
            File.WriteAllText(Path.Combine(m_sFolder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
            var appObject = new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(m_sFolder) };

            // The editor is built directly with the refusing programming point instead of through
            // Editor, which accepts points only alongside settings.
            new EditItemShared(appObject, new KeepingDeletedLines(), null).DeleteItem(quote, quote.LineItemMasters[1], null, 0, out EditItemSharedResults results);

            // As SimpleQuoteOperations prices the quote before its save.
            TormeVex.Quotation.QuotePricingTotals totals = TormeVex.NameValue.Pricing.GetQuoteTotals(quote, new QuotePricingParams());
            // Totals of 100 rather than 200 show that the line deleted but kept contributes
            // nothing to either grand total.
            Assert.Equal(new[] { 100.0, 100.0 }, new[] { totals.DealerGrandTotal, totals.CustomerGrandTotal });
        }

        [Fact]
        public void ALockedLineOrOneWithoutItsPK_IsNotDeleted_AndTheUserIsTold()
        {
            clsQuotation quote = Quote(Line(1, 1), Line(2, 1));
            quote.LineItemMasters[0].IsLocked = true;
            // One line is locked and the other lacks its PK. The expected message is the same
            // locked text for both.
            quote.LineItemMasters[1].MissingPK = true;
            EditItemShared editor = Editor("");

            // ToList iterates over a copy, so the loop does not depend on the quote's own list
            // staying unchanged.
            foreach (clsLineItemMaster line in quote.LineItemMasters.ToList())
            {
                EditItemSharedResults results = null;
                // results is assigned inside the lambda through its out parameter and read after
                // Run returns the text of the message shown.
                string message = MessageBoxCloser.Run(() => editor.DeleteItem(quote, line, null, 0, out results));

                Assert.Equal("The line item master is locked.", message);
                Assert.Empty(results.DeletedLines);
            }
            // Neither refused line may have been removed.
            Assert.Equal(2, quote.LineItemMasters.Count);
        }

        [Fact]
        public void ChangingALinesQuantity_GivesItsLineItemsTheirShareAndExtendsTheirPricesToIt()
        {
            clsLineItemMaster line = Line(1, 2);
            clsLineItem item = line.LineItems[0];
            item.DealerPrice = 100;
            item.DealerExtendedPrice = 400;
            item.CustomerPrice = 150;
            item.CustomerExtendedPrice = 600;
            clsQuotation quote = Quote(line);

            // The master goes from 2 to 3, so its item goes from 4 to 6. The extended prices
            // follow the unit prices times the new item quantity: dealer 100 × 6 = 600 and
            // customer 150 × 6 = 900, up from 400 and 600 at 4.
            bool changed = Editor("").ChangeQuantityWithMaxCheck(quote, 3, line, null, false, 0, false, false, out EditItemSharedResults results);

            Assert.True(changed);
            Assert.Equal(3, line.Quantity);
            Assert.Equal(6, item.Quantity);
            Assert.Equal(new[] { line.LineItemMasterID }, results.QuantityChangedLines);
            Assert.Equal(new[] { 600.0, 900.0 }, new[] { item.DealerExtendedPrice, item.CustomerExtendedPrice });
        }

        [Fact]
        public void AQuantityOfZeroOrALockedLinesChange_IsRefused()
        {
            clsLineItemMaster line = Line(1, 2);
            clsLineItemMaster locked = Line(2, 2);
            locked.IsLocked = true;
            clsQuotation quote = Quote(line, locked);
            // EnableLineItemZeroQtyCancel is set to false. A quantity of 0 is then expected to be
            // refused outright, just like any change to a locked line.
            EditItemShared editor = Editor("EnableLineItemZeroQtyCancel=\"false\"");

            Assert.False(editor.ChangeQuantityWithMaxCheck(quote, 0, line, null, false, 0, true, false, out EditItemSharedResults zero));
            Assert.False(editor.ChangeQuantityWithMaxCheck(quote, 5, locked, null, false, 0, true, false, out EditItemSharedResults lockedResults));

            // Both refusals must leave the quantities at 2 and report no change at all.
            Assert.Equal(2, line.Quantity);
            Assert.Equal(2, locked.Quantity);
            Assert.False(zero.AnyChanges || lockedResults.AnyChanges);
        }

        [Fact]
        public void ReducingALinePastItsLastRevisionDate_SuggestsAFeeOfItsPricesTimesTheQuantityTakenOff()
        {
            // A large order: 7,500 a unit, 2,000 of 5,000 units taken off (a fee above 10,000,000).
            clsLineItemMaster line = Line(1, 5000);
            line.LineItems[0].CustomerPrice = 6000;
            // A revision date of yesterday puts the line past it, which, with
            // PromptForCancelFeeIfPastLRD on, leads to the fee prompt.
            line.LineItems[0].LastRevisionDate = DateTime.Today.AddDays(-1);
            // A second item at 1,500 a unit with Multiplier 1 brings the customer price per unit
            // to 6,000 + 1,500.
            line.LineItems.Add(new clsLineItem { Quantity = 5000, Multiplier = 1, CustomerPrice = 1500 });
            clsQuotation quote = Quote(line);
            // The user's security XML grants CanChangeOrderAfterLRD, so the reduction is allowed
            // and only the fee is asked for.
            EditItemShared editor = Editor("PromptForCancelFeeIfPastLRD=\"true\"", "<ZALDETIASecurity><CanChangeOrderAfterLRD value=\"1\" /></ZALDETIASecurity>");
            double suggested = 0;
            EditItemSharedResults results = null;

            // Any dialog other than the CancelFee form is answered Yes. The fee form's suggested
            // Amount is read and accepted with OK.
            MessageBoxCloser.Answer(() => editor.ChangeQuantityWithMaxCheck(quote, 3000, line, null, false, -1, false, false, out results), dialog =>
            {
                if (!(dialog is ZALDETIA.QuoteManagement.CancelFee))
                    return DialogResult.Yes;
                suggested = ((ZALDETIA.QuoteManagement.CancelFee)dialog).Amount;
                return DialogResult.OK;
            });

            // 7,500 × (5,000 − 3,000) = 15,000,000. The same amount must reappear as the price of
            // the added fee line.
            Assert.Equal(15000000, suggested);
            Assert.Equal(3000, line.Quantity);
            // AddedCancelFeeLines must hold exactly one ID, and the line with that ID must carry a
            // single CancellationFee item.
            clsLineItem fee = quote.LineItemMasters.Single(master => master.LineItemMasterID == Assert.Single(results.AddedCancelFeeLines)).LineItems.Single();
            Assert.Equal(ConfiguratorTypes.CancellationFee, fee.ConfiguratorType);
            Assert.Equal(15000000, fee.CustomerPrice);
        }

        [Fact]
        public void APreferenceChangedInAnEdit_ReplacesTheQuotesOfTheSameBrandGroupAndName()
        {
            clsQuotation quote = Quote();
            // Two entries share brand 4 and the name Tint but differ in group, and a third has the
            // same group and name under brand 5, so only an exact match on all three keys can be
            // replaced.
            quote.ConfiguratorPreferences = new TormeVex.Preferences.clsPreferencesList
            {
                new TormeVex.Preferences.clsPreferences { BrandID = 4, GroupName = "Glass", Name = "Tint", AnswerName = "Clear" },
                new TormeVex.Preferences.clsPreferences { BrandID = 4, GroupName = "Frame", Name = "Tint", AnswerName = "Oak" },
                new TormeVex.Preferences.clsPreferences { BrandID = 5, GroupName = "Glass", Name = "Tint", AnswerName = "Clear" }
            };

            Editor("").UpdateQuotePreferences(quote, new TormeVex.Preferences.clsPreferencesList
            {
                new TormeVex.Preferences.clsPreferences { BrandID = 4, GroupName = "Glass", Name = "Tint", AnswerName = "Bronze" }
            });

            // Only the brand 4 Glass Tint entry is dropped. Its replacement is appended at the
            // end, and the XML form of the preferences is rebuilt to include it.
            Assert.Equal(new[] { "4 Frame Oak", "5 Glass Clear", "4 Glass Bronze" },
                quote.ConfiguratorPreferences.Select(p => p.BrandID + " " + p.GroupName + " " + p.AnswerName));
            Assert.Contains("Bronze", quote.ConfiguratorPreferencesXML);
        }

        [Fact]
        public void ANewLine_IsRefusedOnceTheQuoteHoldsItsMaximumOfLines_UnlessTheUserMayOverrideIt()
        {
            clsQuotation quote = Quote(Line(1, 1), Line(2, 1));
            // The maximum is 2 and the quote already holds 2 lines.
            const string maximum = "MaximumLineItemMastersPerQuote=\"2\"";

            bool refused = true;
            // The refusal must also show a message, captured by Run.
            string message = MessageBoxCloser.Run(() => refused = !Editor(maximum).BeforeNewLineAttempt(quote, false, -1));
            Assert.True(refused);
            Assert.NotNull(message);
            // The OverrideLineItemMasterMaximum permission lets the same attempt through at the
            // maximum.
            Assert.True(Editor(maximum, "<ZALDETIASecurity><OverrideLineItemMasterMaximum value=\"1\" /></ZALDETIASecurity>").BeforeNewLineAttempt(quote, false, -1));
            quote.LineItemMasters.RemoveAt(1);
            // With one line removed there is room again without any override.
            Assert.True(Editor(maximum).BeforeNewLineAttempt(quote, false, -1));
        }

        [Fact]
        public void NewLines_AreAddedOnceAtTheEndAndNumbered()
        {
            clsLineItemMaster existing = Line(1, 1);
            clsQuotation quote = Quote(existing);
            // The list mixes two new lines numbered 0 with a line the quote already holds.
            var newLines = new LineItemMasterList { Line(0, 1), existing, Line(0, 1) };

            bool added = Editor("").AfterNewItems(quote, newLines, false, 0, -1, false, 0, out EditItemSharedResults results);

            Assert.True(added);
            // The existing line is not added a second time. The two new lines follow it in list
            // order and are renumbered 2 and 3.
            Assert.Equal(new[] { existing, newLines[0], newLines[2] }, quote.LineItemMasters);
            Assert.Equal(new[] { 1, 2, 3 }, quote.LineItemMasters.Select(line => line.Number));
            Assert.Equal(new[] { newLines[0].LineItemMasterID, newLines[2].LineItemMasterID }, results.AddedLines);
            // The last line added is the one to select.
            Assert.Equal(newLines[2].LineItemMasterID, results.LineToSelect);
        }

        private class RefusingANewLine : ProgrammingPoints
        {
            public clsLineItemMaster Refused;
            /// <summary>
            /// AfterNewLineItem answers false only for the line set in Refused.
            /// </summary>
            public override bool AfterNewLineItem(clsQuotation oQuote, clsLineItemMaster oNewLIM, clsApplicationObject oAppObject) { return oNewLIM != Refused; }
        }

        [Fact]
        public void NewLinesWhoseLastTheCustomersCodeRefuses_SelectTheLastLineAdded()
        {
            clsQuotation quote = Quote(Line(1, 1));
            var newLines = new LineItemMasterList { Line(0, 1), Line(0, 1) };

            Assert.True(Editor("", null, new RefusingANewLine { Refused = newLines[1] }).AfterNewItems(quote, newLines, false, 0, -1, false, 0, out EditItemSharedResults results));
            // The second new line is refused, so selection falls back to the first, the last one
            // accepted, while AfterNewItems still returns true.
            Assert.Equal(newLines[0].LineItemMasterID, results.LineToSelect);
        }

        [Fact]
        public void AnIncrementalInsert_TakesTheFirstFreeNumberBeforeTheSelectedLine()
        {
            // Numbers 3, 6 and 7. Before index 0 the first free number is 1; between 3 and 6 it is
            // 4. Index 2 sits right after 6 with no gap, so the call returns false with -1.
            clsQuotation quote = Quote(Line(3, 1), Line(6, 1), Line(7, 1));

            Assert.True(EditItemShared.CanInsertIncrementalLine(quote, 0, out int first));
            Assert.Equal(1, first);
            Assert.True(EditItemShared.CanInsertIncrementalLine(quote, 1, out int between));
            Assert.Equal(4, between);
            Assert.False(EditItemShared.CanInsertIncrementalLine(quote, 2, out int none));
            Assert.Equal(-1, none);
        }
    }
}
