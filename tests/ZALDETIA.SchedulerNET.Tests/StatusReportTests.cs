using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class StatusReportTests
    {
        [Fact]
        public void TheAdvancedStatusReportSearchesTheChosenWorkOrderStatusesByTheirValues()
        {
            using (StatusReportAdvancedControl control = new StatusReportAdvancedControl())
            {
                ((ComboBox)control.Controls.Find("comboBoxType", true).Single()).SelectedIndex = (int)SearchType.WorkOrder;
                ListBox statuses = (ListBox)control.Controls.Find("listStatus", true).Single();
                statuses.SetSelected(statuses.Items.IndexOf("Scheduled"), true);
                statuses.SetSelected(statuses.Items.IndexOf("Hold"), true);

                Assert.Equal(new[] { (int)ScheduledStatus.Scheduled, (int)ScheduledStatus.Hold }, control.SelectedStatuses);
            }
        }
    }
}
