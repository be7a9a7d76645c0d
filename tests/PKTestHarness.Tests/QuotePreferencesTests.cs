/*
 * Checks that values typed into the harness's quote-preferences grid and confirmed with OK end up
 * on the quote the form holds. The test first builds a client folder through a private method of
 * PKTestHarnessMainTests. It then runs the startup helper for a config and application object,
 * opens the form, and clicks its private preferences button through reflection.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.PKTestHarness;
using WeltaRiaEditor;
using Xunit;
using ZALDETIA.ApplicationObject;

namespace PKTestHarness.Tests
{
    /// <summary>The harness's preferences button over the quote it opens with, in the client folder of PKTestHarnessMainTests.</summary>
    public class QuotePreferencesTests : IDisposable
    {
        private readonly PKTestHarnessMainTests m_oClientFolder = new PKTestHarnessMainTests();

        public void Dispose()
        {
            m_oClientFolder.Dispose();
            // The thread-exception handlers kept for the startup helper type are removed as well,
            // so they do not carry into later tests.
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        [Fact]
        public void ThePreferencesEnteredOnOkBecomeTheQuotes()
        {
            typeof(PKTestHarnessMainTests).GetMethod("MakeClientFolder", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(m_oClientFolder, null);
            PKToolsConfig config;
            clsApplicationObject appObject;
            // The form needs config and appObject, which only a successful BeforeMainForm supplies
            // through its out parameters.
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                BindingFlags field = BindingFlags.NonPublic | BindingFlags.Instance;
                var button = (ToolStripItem)typeof(FormNewTestHarness).GetField("PrefItemButton", field).GetValue(form);
                // The dialog callback edits the grid's second column and returns OK. The only text
                // captured must be "Quote Preferences".
                Assert.Equal(new[] { "Quote Preferences" }, MessageBoxCloser.Answer(() => button.PerformClick(), f =>
                {
                    DataGridView values = f.Controls.OfType<DataGridView>().Single();
                    // Row 0 feeds MarginPctPreference and row 3 feeds Tax2Preference, as the
                    // checks on the quote below confirm.
                    values.Rows[0].Cells[1].Value = "12.5";
                    values.Rows[3].Cells[1].Value = "7";
                    return DialogResult.OK;
                }));
                var quote = (clsQuotation)typeof(FormNewTestHarness).GetField("oQuote", field).GetValue(form);
                Assert.Equal(12.5, quote.MarginPctPreference);
                Assert.Equal(7, quote.Tax2Preference);
            }
        }
    }
}
