/*
 * Checks that, for a configurator without the combined-dialog setting, editing a line opens a
 * DECForm and the colour chosen there becomes the line's. The callback finds the form's only
 * ComboBox and selects its second item. It then raises the commit event and clicks the accept
 * button, and the test reads the edited line's description and dealer price.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class EditThroughTheDECFormTests
    {
        /// <summary>A user without the combined dialog edits a line in WeltaRia.Client's classic DEC: the answer chosen there is the edited line's.</summary>
        [Fact]
        public void AnAnswerChosenInTheClassicDECIsTheEditedLines()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                CallConfiguratorEditParams edit = new CallConfiguratorEditParams { LineItemMaster = parameters.LineItemMaster };
                bool result = false;
                // The user picks the colour's other answer and presses OK.
                MessageBoxCloser.Answer(() => result = callConfigurator.CallConfiguratorEditLineItemMaster(edit), dialog =>
                {
                    Assert.IsType<ZALDETIA.DEC.DECForm>(dialog);
                    // Single throws if the form has other than one TableLayoutPanel, or the panel
                    // other than one ComboBox, so a layout change fails here.
                    ComboBox color = dialog.Controls.OfType<TableLayoutPanel>().Single().Controls.OfType<ComboBox>().Single();
                    color.SelectedIndex = 1;
                    // Setting SelectedIndex in code does not raise SelectionChangeCommitted, which
                    // WinForms raises only for a user's choice, so the protected handler is
                    // invoked by reflection to act as the user.
                    typeof(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(color, new object[] { EventArgs.Empty });
                    ((Button)dialog.AcceptButton).PerformClick();
                    return DialogResult.OK;
                });
                Assert.True(result);
                Assert.Equal("Double Hung, Black", edit.LineItemMaster.LineItems[0].Description);
                // The line with the Black answer carries a dealer price of 140.
                Assert.Equal(140f, edit.LineItemMaster.LineItems[0].DealerPrice);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
