/*
 * Checks that the schedules screen still opens into its main control when reading the master
 * schedules fails: the failure shows in an error dialog naming GetAllMasterSchedules, and the
 * schedule tree stays empty.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public partial class ScreenTests
    {
        [Fact]
        public void TheSchedulesScreenOpensThroughItsInitializeAndReportsTheSchedulesItCannotRead()
        {
            Control schedules = null;
            string error = null;
            List<string> dialogs = MessageBoxCloser.Answer(() => schedules = m_oWindow.OpenScreen("Schedules/Schedules"), dialog =>
            {
                // Keeps the first dialog's error text only; every later dialog is still answered
                // with OK.
                error = error ?? dialog.Controls.Find("textError", true)[0].Text;
                return DialogResult.OK;
            });

            Assert.IsType<BaseSchedulesModuleRevised.MainSchedulesControl>(schedules);
            Assert.Contains("Error", dialogs);
            Assert.Contains("GetAllMasterSchedules", error);
            Assert.Empty(Find<TreeView>(schedules, "tvSchedules").Nodes);
        }
    }
}
