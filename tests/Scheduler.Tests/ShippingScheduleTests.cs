using System.Windows.Forms;
using Xunit;
using System.Linq;
using System.Reflection;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The shipping schedule (287's FormShippingSchedule).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheShippingScheduleOpensFromTheShippingMenuAndListsTheOrdersItsSalesOrderSearchFinds()
        {
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber");
            rows.Rows.Add("5001");
            rows.Rows.Add("5002");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            // The filled list paints through user32 (113's VirtualListView), which Mono lacks: the search button is clicked with the window hidden.
            schedule.Hide();

            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            var said = MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);
            Assert.Empty(said);

            Assert.Equal(new[] { "5001", "5002" }, Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1").View.ViewItems.Select(i => ((ZALDETIA.View.WorkOrderViewTag)i.Tag).WorkOrderNumber));
            Assert.Equal("Current View: Default", Find<StatusBar>(schedule, "statusBar1").Panels[0].Text);
            schedule.Dispose();
        }
    }
}
