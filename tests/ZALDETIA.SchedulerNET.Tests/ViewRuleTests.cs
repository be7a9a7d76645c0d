/*
 * Checks that the shipping schedule form joins the filters of three columns of the default
 * manage-orders view into its filter status text. Each column's clause is expected in parentheses
 * and joined to the one before it by the following column's operand: AND, then OR, because the
 * third column is set to Or. The form's view field and its refresh method are not public, so
 * reflection sets the view first and then calls the refresh.
 */
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.View;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ViewRuleTests
    {
        [Fact]
        public void TheShippingSchedulesStatusBarJoinsTheFilteredColumnsByTheirAndOrOr()
        {
            IView view = WorkOrderView.GenerateDefaultViewManageOrders();
            view.Fields[0].Filters.Add("= 'A'");
            view.Fields[1].Filters.Add("= 'B'");
            view.Fields[2].Filters.Add("= 'C'");
            view.Fields[2].FilterOperand = FilterOperands.Or;

            using (FormShippingSchedule form = new FormShippingSchedule(new RecordingDataAccess(), null, null))
            {
                BindingFlags hidden = BindingFlags.NonPublic | BindingFlags.Instance;
                typeof(FormShippingSchedule).GetField("m_oIView", hidden).SetValue(form, view);
                // RefreshStatusTab reads the view assigned just above, so the field has to be set
                // before this call.
                typeof(FormShippingSchedule).GetMethod("RefreshStatusTab", hidden).Invoke(form, null);

                StatusBarPanel filter = (StatusBarPanel)typeof(FormShippingSchedule).GetField("statusBarPanel2", hidden).GetValue(form);
                Assert.Equal("Filter : (" + view.Fields[0].Name + " = 'A' ) AND (" + view.Fields[1].Name + " = 'B' ) OR (" + view.Fields[2].Name + " = 'C' )", filter.Text);
            }
        }
    }
}
