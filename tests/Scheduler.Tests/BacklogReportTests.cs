/*
 * Opens the backlog report from the main window's Reports menu and answers every message box with
 * OK, keeping the strings MessageBoxCloser.Answer collects. The first test expects two Error
 * dialogs on opening and an empty schedule list. The second gets past those dialogs, clicks Print
 * with nothing checked, and expects only the request for a schedule.
 */
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The backlog report (FormBacklogReport).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheBacklogReportOpensFromTheReportsMenuAndReportsTheUnreachableServerOnReadingAndListingItsSchedules()
        {
            Form report = null;
            var said = MessageBoxCloser.Answer(() => report = (Form)m_oWindow.OpenScreen("Reports/Backlog Report"), dialog => DialogResult.OK);

            Assert.Equal(new[] { "Error", "Error" }, said);
            Assert.Empty(Find<CheckedListBox>(report, "clbSchedules").Items);
            report.Dispose();
        }

        [Fact]
        public void TheBacklogReportsPrintWithNoScheduleCheckedAsksForOne()
        {
            Form report = null;
            MessageBoxCloser.Answer(() => report = (Form)m_oWindow.OpenScreen("Reports/Backlog Report"), dialog => DialogResult.OK);

            Assert.Equal(new[] { "At least one schedule needs to be checked." },
                MessageBoxCloser.Answer(() => Find<Button>(report, "btnPrint").PerformClick(), dialog => DialogResult.OK));
            report.Dispose();
        }
    }
}
