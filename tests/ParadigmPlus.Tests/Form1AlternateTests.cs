/*
 * Exercises creating alternates and copies of saved quotes on Form1. It covers which save hooks
 * run, how an alternate links to its parent without taking its quote number, and which lines the
 * alternate dialog ticks first. It also covers how a global change or a missing product-knowledge
 * version stops the operation. Quotes are stored through the local data access, and
 * InstallPKVersions creates and fills the Configurators and Versions tables these cases rely on.
 * Dialogs raised during a call are answered by callbacks, and the texts they show are compared
 * after dropping the "Quotes" entries.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ClientApplication;
using Xunit;
using ZALDETIA.GlobalChanges;

namespace ParadigmPlus.Tests
{
    /// <summary>The alternate's save hooks, its quote number, the lines its dialog starts with and the lines its global change reaches; the copy's PK checks.</summary>
    public partial class Form1Tests
    {
        [Fact]
        public void AnAlternateEndsItsSaveWithAfterQuoteSaveAndTakesNoNumberFromItsQuote()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            oQuote.QuoteNumber = "Q-1001";
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            // Clearing the recorded hooks here keeps only those fired by creating the alternate,
            // so saving the original adds nothing to the expected sequence.
            LaunchRecorder.SaveHooks.Clear();

            Assert.True(m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, new CreateAlternateOptions()));
            Assert.Equal(new[] { "BeforeQuoteSave", "BeforeQuoteSaveEvent", "AfterQuoteSave" }, LaunchRecorder.SaveHooks);
            // The alternate becomes the quote shown in the quote control, so its ID is read from
            // there and reloaded from the local store.
            clsQuotation oAlternate = LoadLocal(((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).CurrentQuote.QuotationID);
            Assert.Equal(oQuote.QuotationID, oAlternate.ParentQuotes.Single().ParentID);
            // The alternate has no quote number, while the original keeps Q-1001, as the lookup by
            // number below shows.
            Assert.True(string.IsNullOrEmpty(oAlternate.QuoteNumber));
            // The number still finds the quote itself.
            clsQuotation oFound = new clsQuotation();
            Assert.True(m_oAppObject.LocalDataAccess.LoadQuote(ref oFound, "Q-1001"));
            Assert.Equal(oQuote.QuotationID, oFound.QuotationID);
        }

        [Fact]
        public void TheAlternatesDialogTicksTheLinesSelectedOnScreenElseAll()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            Assert.True(m_oForm.Current_OpenQuote(oQuote.QuotationID, false, null, true, true, false, false, false, string.Empty, false));
            // With no line selected on screen, the dialog ticks both lines of the saved quote.
            InDialog<FormAlternateQuote>(() => m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null),
                oDialog => Assert.Equal(2, ((CheckedListBox)oDialog.Controls["Lines"]).CheckedItems.Count));

            ((ListView)((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).SelectedTab.Controls["Lines"]).Items[1].Selected = true;
            // Selecting only the second list row narrows the ticked set to that one line, listed
            // as "2 Casement".
            InDialog<FormAlternateQuote>(() => m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null),
                oDialog => Assert.Equal("2 Casement", ((CheckedListBox)oDialog.Controls["Lines"]).CheckedItems.Cast<object>().Single().ToString()));
        }

        [Fact]
        public void AnAlternatesGlobalChangeRunsTheCopiesOfTheLinesItsOptionsName()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            // Every line gets brand 7, so the change list keyed by brand 7 applies to it.
            oQuote.LineItemMasters.ForEach(l => l.BrandID = 7);
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            // With no versions passed, the tables get only the configurator row.
            InstallPKVersions(Guid.Empty);
            // Only the second line is named, so only its copy is put through the change.
            var oChanges = new GlobalChangeOptions { LineItemMastersToChange = new System.Collections.Generic.List<Guid> { oQuote.LineItemMasters[1].LineItemMasterID } };
            oChanges.Changes.Add(7, new GlobalChangeList { new GlobalChange { Name = "Color", ReplacementValue = "White", BrandID = 7 } });
            bool bMade = true;
            // The named line's copy runs through its configurator, which is not on this machine: the alternate is not made.
            var seen = MessageBoxCloser.Answer(() => bMade = m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID,
                new CreateAlternateOptions { ChangeType = CreateAlternateOptions.AlternateChangeTypes.GlobalChanges, GlobalChangeOptions = oChanges }),
                oDialog => oDialog.GetType().Name == "MessageBoxForm" ? DialogResult.OK : DialogResult.None);
            // bMade starts true, so false here can only come from the call's return value.
            Assert.False(bMade);
            Assert.Equal(new[] { "Can't find the configurator entry for this line item." }, seen.Where(s => s != "Quotes"));
        }

        /// <summary>The local store's PK versions: the configurator's, a row each (none: the tables only).</summary>
        void InstallPKVersions(Guid gConfiguratorID, params int[] PKVersions)
        {
            // A single command on the local store's connection carries every statement as one
            // batch.
            using (var oConnection = m_oAppObject.LocalDataAccess.GetDBConnection())
            using (var oCommand = oConnection.CreateCommand())
            {
                // The Configurators row is given type 1 and the name Windows. BrandVersions is
                // created but left empty.
                oCommand.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);"
                    + "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);"
                    + "CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT);"
                    + "INSERT INTO Configurators VALUES (@Configurator, 1, 'Windows', '', '')";
                // The configurator ID is bound once as a SQLite GUID parameter and reused by every
                // Versions row.
                ZALDETIA.LocalDataAccess.DBFactory.AddParameterGuid(oCommand, "@Configurator", gConfiguratorID, DataProviderType.SQLite);
                for (int i = 0; i < PKVersions.Length; i++)
                {
                    // Each version appends its own INSERT, with parameter names suffixed by its
                    // index. For example, versions {5, 6} add @Version0/@PK0 and @Version1/@PK1,
                    // and each row gets a fresh VersionID.
                    oCommand.CommandText += ";INSERT INTO Versions VALUES (@Version" + i + ", @Configurator, @PK" + i + ", 0, '')";
                    ZALDETIA.LocalDataAccess.DBFactory.AddParameterGuid(oCommand, "@Version" + i, Guid.NewGuid(), DataProviderType.SQLite);
                    ZALDETIA.LocalDataAccess.DBFactory.AddParameterInt32(oCommand, "@PK" + i, PKVersions[i]);
                }
                // The whole concatenated batch runs here at once. With no versions, only the
                // CREATE statements and the Configurators insert run.
                oCommand.ExecuteNonQuery();
            }
        }

        [Fact]
        public void TheCopyIsRefusedForALineOnAPKVersionNotOnThisMachineOrWhoseConfiguratorHasNone()
        {
            // Two refusal cases follow: a line on PK version 3 while only 5 is installed for its
            // configurator, and a line whose configurator has no row at all.
            Guid gConfigurator = Guid.NewGuid();
            InstallPKVersions(gConfigurator, 5);
            clsQuotation oOlder = SaveQuoteWithLines("Windows");
            oOlder.LineItemMasters[0].ConfiguratorID = gConfigurator;
            oOlder.LineItemMasters[0].ProductKnowledgeVer = 3;
            clsQuotation oNone = SaveQuoteWithLines("Doors");
            // A fresh configurator ID matches no Configurators row.
            oNone.LineItemMasters[0].ConfiguratorID = Guid.NewGuid();
            foreach (clsQuotation oQuote in new[] { oOlder, oNone })
                Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            // Counting before and after shows that neither refused copy left a quote in the local
            // store.
            long lQuotes = CountLocalQuotes();

            foreach (var oCase in new[] { Tuple.Create(oOlder, "The quote has lines whose PK version is missing."),
                Tuple.Create(oNone, "The product knowledge of this quote is not on this machine.") })
            {
                // gCopy starts as a fresh GUID, so the Guid.Empty check below can only pass
                // through the call's return value.
                Guid gCopy = Guid.NewGuid();
                var seen = MessageBoxCloser.Answer(() => gCopy = m_oForm.OnCopyQuote(oCase.Item1.QuotationID),
                    oDialog => oDialog.GetType().Name == "MessageBoxForm" ? DialogResult.OK : DialogResult.None);
                Assert.Equal(Guid.Empty, gCopy);
                Assert.Equal(new[] { oCase.Item2 }, seen.Where(s => s != "Quotes"));
            }
            Assert.Equal(lQuotes, CountLocalQuotes());
        }

        /// <summary>A line on its configurator's installed PK version is not missing it, whatever its brand's own PK version number: the alternate goes on to its options.</summary>
        [Fact]
        public void AnAlternateOfALineOnAnInstalledPKVersionIsOfferedWhateverItsBrandsPKVersionNumber()
        {
            Guid gConfigurator = Guid.NewGuid();
            InstallPKVersions(gConfigurator, 5);
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            oQuote.LineItemMasters[0].ConfiguratorID = gConfigurator;
            // ProductKnowledgeVer matches the installed 5. The differing PKVersionNumber of 3 must
            // not stop the alternate.
            oQuote.LineItemMasters[0].ProductKnowledgeVer = 5;
            oQuote.LineItemMasters[0].PKVersionNumber = 3;
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));

            bool bOffered = false;
            MessageBoxCloser.Answer(() => m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null), oDialog =>
            {
                // The flag records whether the alternate dialog appeared. That dialog is
                // cancelled, and every other window gets DialogResult.None.
                bOffered |= oDialog is FormAlternateQuote;
                return oDialog is FormAlternateQuote ? DialogResult.Cancel : DialogResult.None;
            });
            Assert.True(bOffered);
        }
    }
}
