/*
 * Gives ScreenData in-memory answers for the receive returns scan and tests it. Work orders come
 * from ReturnOrders, by exact number or by ID, and saving a returned unit gives it key 7. The
 * save, the work order update and the move each add a string to Writes, so the assert sees them in
 * the order the screen calls them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The receive returns scan's calls.</summary>
    public partial class ScreenData
    {
        public List<WorkOrder> ReturnOrders = new List<WorkOrder>();

        public override DataSet GetWorkOrderDataFromNumber(string WorkOrderNumber)
        {
            DataSet found = new DataSet();
            found.Tables.Add(Table("WorkOrderID", "ReturnedUnitID"));
            foreach (WorkOrder order in ReturnOrders.Where(o => o.WorkOrderNumber == WorkOrderNumber))
                found.Tables[0].Rows.Add(order.WorkOrderID, DBNull.Value);
            return found;
        }

        public override WorkOrder GetWorkOrderByOrderID(int WorkOrderID)
        {
            // Null when no order has the ID.
            return ReturnOrders.FirstOrDefault(o => o.WorkOrderID == WorkOrderID);
        }

        public override void SaveReturnedUnitInfo(ReturnedUnit Unit, ReturnedUnitSaveAction Action)
        {
            // Sets key 7 on the passed unit, as an identity insert would, so the calls after the
            // save see it.
            Unit.ReturnedUnitID = 7;
            Writes.Add("return " + Unit.ReturnedUnitID + " (" + Unit.Reason + ")");
        }

        public override void UpdateWorkOrderReturnedUnit(int WorkOrderID, int ReturnedUnitID)
        {
            Writes.Add("work order " + WorkOrderID + " returned unit " + ReturnedUnitID);
        }

        public override bool UpdateAllLocation(string Number, byte Type, string Location, string SubLocation)
        {
            Writes.Add("move " + Number + " to " + Location);
            return true;
        }
    }

    /// <summary>Bar Coding's receive returns scan (FormScanReceiveReturns).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void AScannedReturnIsReceivedToTheChosenLocationWithItsReasonAndAWorkOrderThatIsNoReturnIsRefused()
        {
            m_oData.ReturnOrders.Add(new WorkOrder { WorkOrderID = 41, WorkOrderNumber = "2001 1of1", IsReturn = true });
            m_oData.ReturnOrders.Add(new WorkOrder { WorkOrderID = 42, WorkOrderNumber = "2002 1of1" });

            using (Form returns = (Form)m_oWindow.OpenScreen("Bar Coding/Receive Returns"))
            {
                Scan(returns, "2002");
                // 2002 1of1 is not flagged IsReturn, so the scan is refused.
                Assert.Equal("Work order 2002 1of1 is not a valid return unit.", Find<Label>(returns, "lblScanStatus").Text);
                Scan(returns, "2001");
                Assert.Equal("Work order 2001 1of1 scanned", Find<Label>(returns, "lblScanStatus").Text);

                Find<ComboBox>(returns, "cboLocation").SelectedIndex = 0;
                Find<TextBox>(returns, "txtReason").Text = "Wrong size";
                Find<Button>(returns, "btnCommit").PerformClick();
                // The writes come in order: the saved return with its reason, then work order 41
                // linked to unit 7, then the move to Main, the location at index 0.
                Assert.Equal(new[] { "return 7 (Wrong size)", "work order 41 returned unit 7", "move 2001 1of1 to Main" }, m_oData.Writes);
            }
        }
    }
}
