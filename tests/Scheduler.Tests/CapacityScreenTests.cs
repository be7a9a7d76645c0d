/*
 * Opens Schedules/Capacity through the main window and expects three things: a MainCapacityControl
 * back, exactly one Error dialog whose textError box mentions GetLaborPoolsList, and a labor pool
 * tree with no nodes.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public partial class ScreenTests
    {
        [Fact]
        public void TheCapacityScreenOpensThroughItsInitializeAndReportsTheLaborPoolsItCannotRead()
        {
            Control capacity = null;
            string error = null;
            List<string> dialogs = MessageBoxCloser.Answer(() => capacity = m_oWindow.OpenScreen("Schedules/Capacity"), dialog =>
            {
                // Searches the dialog's whole control tree; indexing [0] makes the callback throw
                // if no textError box exists.
                error = dialog.Controls.Find("textError", true)[0].Text;
                return DialogResult.OK;
            });

            Assert.IsType<BaseSchedulesModuleRevised.MainCapacityControl>(capacity);
            Assert.Equal(new[] { "Error" }, dialogs);
            Assert.Contains("GetLaborPoolsList", error);
            Assert.Empty(Find<TreeView>(capacity, "tvLaborPools").Nodes);
        }
    }
}
