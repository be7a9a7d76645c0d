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
    /// <summary>The alternate's save hooks, its quote number, the lines its dialog starts with and the lines its global change reaches.</summary>
    public partial class Form1Tests
    {
        [Fact]
        public void AnAlternateEndsItsSaveWithAfterQuoteSaveAndTakesNoNumberFromItsQuote()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            oQuote.QuoteNumber = "Q-1001";
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            LaunchRecorder.SaveHooks.Clear();

            Assert.True(m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, new CreateAlternateOptions()));
            Assert.Equal(new[] { "BeforeQuoteSave", "BeforeQuoteSaveEvent", "AfterQuoteSave" }, LaunchRecorder.SaveHooks);
            clsQuotation oAlternate = LoadLocal(((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).CurrentQuote.QuotationID);
            Assert.Equal(oQuote.QuotationID, oAlternate.ParentQuotes.Single().ParentID);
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
            InDialog<FormAlternateQuote>(() => m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null),
                oDialog => Assert.Equal(2, ((CheckedListBox)oDialog.Controls["Lines"]).CheckedItems.Count));

            ((ListView)((QuoteControl)m_oForm.Controls["m_oQuoteControl"]).SelectedTab.Controls["Lines"]).Items[1].Selected = true;
            InDialog<FormAlternateQuote>(() => m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID, null),
                oDialog => Assert.Equal("2 Casement", ((CheckedListBox)oDialog.Controls["Lines"]).CheckedItems.Cast<object>().Single().ToString()));
        }
    

        [Fact]
        public void AnAlternatesGlobalChangeRunsTheCopiesOfTheLinesItsOptionsName()
        {
            clsQuotation oQuote = SaveQuoteWithLines("Windows");
            oQuote.LineItemMasters.ForEach(l => l.BrandID = 7);
            Assert.True(m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync));
            using (var oConnection = m_oAppObject.LocalDataAccess.GetDBConnection())
            using (var oCommand = oConnection.CreateCommand())
            {
                oCommand.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);"
                    + "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);";
                oCommand.ExecuteNonQuery();
            }
            var oChanges = new GlobalChangeOptions { LineItemMastersToChange = new System.Collections.Generic.List<Guid> { oQuote.LineItemMasters[1].LineItemMasterID } };
            oChanges.Changes.Add(7, new GlobalChangeList { new GlobalChange { Name = "Color", ReplacementValue = "White", BrandID = 7 } });
            bool bMade = true;
            // The named line's copy runs through its configurator, which is not on this machine: the alternate is not made.
            var seen = MessageBoxCloser.Answer(() => bMade = m_oForm.OnCreateAlternateWithOptions(oQuote.QuotationID,
                new CreateAlternateOptions { ChangeType = CreateAlternateOptions.AlternateChangeTypes.GlobalChanges, GlobalChangeOptions = oChanges }),
                oDialog => oDialog.GetType().Name == "MessageBoxForm" ? DialogResult.OK : DialogResult.None);
            Assert.False(bMade);
            Assert.Equal(new[] { "Can't find the configurator entry for this line item." }, seen.Where(s => s != "Quotes"));
        }
    }
}
