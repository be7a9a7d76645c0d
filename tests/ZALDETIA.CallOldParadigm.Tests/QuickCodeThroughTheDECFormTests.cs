using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using WeltaRia;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class QuickCodeThroughTheDECFormTests
    {
        /// <summary>
        /// A fully configured quick code in the classic DEC: the configurator loads the code's saved unit on a new group and edits it
        /// with no line (NewLineItemMasterFromQuickCode's EditWindowGroupDEC(wg, null, false)); the dialog opens as for a
        /// new line (it threw on the null line, which the quick code's catch swallowed, so no line was made).
        /// </summary>
        [Fact]
        public void AFullyConfiguredQuickCodesGroupIsEditedInTheClassicDECWithNoLine()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = (CallConfigurator)typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                // The quick code's XML: a saved unit of the brand's window set.
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                WindowAndDoorConfigurator configurator = (WindowAndDoorConfigurator)callConfigurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 0, null, null);
                AWindowGroup wg = configurator.GetNewWindowGroup(new TormeVex.Quotation.clsLineItemMaster());
                wg.LoadSerialization(parameters.LineItemMaster.UnitConfiguration, false, true);

                object result = null;
                MessageBoxCloser.Answer(() => result = typeof(WindowAndDoorConfigurator).GetMethod("EditWindowGroupDEC", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(configurator, new object[] { wg, null, false }), dialog =>
                {
                    Assert.IsType<ZALDETIA.DEC.DECForm>(dialog);
                    ((Button)dialog.AcceptButton).PerformClick();
                    return DialogResult.OK;
                });
                Assert.Equal(DEC.DecDialogResults.OK, result);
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
