/*
 * Tests WorkOrderManager splitting, ship-date changes, status changes and ship-method changes
 * against a RecordingDataAccess. The recorder logs each write as a short text in call order, and
 * the assertions compare that list exactly, so the order of writes matters. Dialogs are answered
 * through MessageBoxCloser, sometimes by filling in their controls first.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class WorkOrderManagerTests
    {
        /// <summary>
        /// Each order gets a new LineItemID, so orders only count as splits of one line when a test
        /// makes their IDs match.
        /// </summary>
        private static WorkOrder Order(string Number, double Quantity, ScheduledStatus Status = ScheduledStatus.Scheduled)
        {
            return new WorkOrder { WorkOrderNumber = Number, Quantity = Quantity, LineItemID = Guid.NewGuid(), CurrentScheduledStatus = Status, QuoteNumber = "Q1" };
        }

        [Fact]
        public void AWorkOrderSplitsOnceIntoOneUnitOrdersItsStoredSplitsAreWrittenAgainAndAReturnIsLeft()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            WorkOrderManager manager = new WorkOrderManager(data, data.SchedulerConfiguration);
            WorkOrder order = Order("1001", 3);

            WorkOrderList split = manager.SplitWorkOrders(new WorkOrderList { order });

            // A quantity of 3 is expected to become three orders, "1001 1of3" to "1001 3of3", each
            // with a work-order quantity of 1.
            Assert.Equal(new[] { "1001 1of3", "1001 2of3", "1001 3of3" }, split.Select(o => o.WorkOrderNumber));
            Assert.All(split, o => Assert.Equal(1, o.WorkOrderQty));
            // Each new split is written with ID 0, and the split flag is written once, after all
            // the splits.
            Assert.Equal(new[] { "split 0 1001 1of3 qty 1", "split 0 1001 2of3 qty 1", "split 0 1001 3of3 qty 1", "split flag True" }, data.Writes);
            // Splitting the same order again is expected to return nothing.
            Assert.Empty(manager.SplitWorkOrders(new WorkOrderList { order }));

            data.Writes.Clear();
            WorkOrder stored = Order("1002", 2);
            // Stored splits are keyed by line item. The manager is expected to write them again
            // under their stored IDs, 17 and 18, instead of making new ones.
            data.StoredSplits[stored.LineItemID] = new WorkOrderInfoList { new WorkOrderInfo { WorkOrderID = 17, WorkOrderNumber = "1002 1of2", WorkOrderQty = 1 },
                new WorkOrderInfo { WorkOrderID = 18, WorkOrderNumber = "1002 2of2", WorkOrderQty = 1 } };
            WorkOrder returned = Order("1003", 4);
            returned.IsReturn = true;

            split = manager.SplitWorkOrders(new WorkOrderList { stored, returned });

            Assert.Equal(new[] { "split 17 1002 1of2 qty 1", "split 18 1002 2of2 qty 1", "split flag True" }, data.Writes);
            // The two results are the stored pair. The return order produces no write and is not
            // among the split orders.
            Assert.Equal(2, split.Count);
        }

        [Fact]
        public void AWorkOrderAlreadyHoldingPartOfItsLineSplitsItsOwnUnitsInTheDialog()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            WorkOrderManager manager = new WorkOrderManager(data, data.SchedulerConfiguration);
            WorkOrder order = Order("1004", 10);
            order.ConfiguratorType = ConfiguratorTypes.ModelDefined;
            // The order holds 4 of the line's 10 units, and the dialog is expected to split those
            // 4: "split into 3,1", giving 3 + 1 = 4. Both results keep the line quantity of 10.
            order.WorkOrderQty = 4;
            WorkOrderList split = null;

            MessageBoxCloser.Answer(() => split = manager.SplitWorkOrders(new WorkOrderList { order }), box => DialogResult.OK);

            Assert.Equal(new[] { "split into 3,1" }, data.Writes);
            Assert.Equal(new[] { 3.0, 1.0 }, split.Select(o => o.WorkOrderQty));
            Assert.Equal(new[] { 10.0, 10.0 }, split.Select(o => o.Quantity));
        }

        [Fact]
        public void APlanShipDateNotifiesTheChangedOrdersAndMovesAReleasedOrderOffItsRunOrChangesNothingWhenCancelled()
        {
            // The configuration turns on ship-date communication. This is what lets the notify
            // write for changed orders occur.
            RecordingDataAccess data = RecordingDataAccess.Configured("SendShipDateCommunication=\"true\"");
            WorkOrderManager manager = new WorkOrderManager(data, data.SchedulerConfiguration);
            WorkOrder released = Order("2001", 1), open = Order("2002", 1);
            data.ReleasedRuns[released.LineItemID] = "Run 5";
            // Only the open order is listed as having a changed ship date, so only 2002 is
            // expected to be notified.
            data.ChangedShipDates.Add(open.LineItemID);
            DateTime date = new DateTime(2026, 3, 4);
            bool changed = false;

            MessageBoxCloser.Answer(() => changed = manager.ChangeShipDateNoGui(date, new WorkOrderList { released, open }, false, "late"), box => DialogResult.Yes);

            Assert.True(changed);
            // The released order is taken off its run and set from Scheduled to NotScheduled
            // before the notification. A single plan-ship write then covers both orders.
            Assert.Equal(new[] { "2001 off Run 5", "2001 Scheduled to NotScheduled", "notify 2002", "plan ship 03/04 2001,2002" }, data.Writes);
            Assert.Equal(date, open.PlanShipDate);

            data.Writes.Clear();
            DateTime shipped = released.ShipDate;
            // Answering Cancel is expected to return false, write nothing and leave the ship date
            // as it was.
            MessageBoxCloser.Answer(() => changed = manager.ChangeShipDateNoGui(date, new WorkOrderList { released }, true, ""), box => DialogResult.Cancel);

            Assert.False(changed);
            Assert.Empty(data.Writes);
            Assert.Equal(shipped, released.ShipDate);
        }

        [Fact]
        public void AStatusChangeToCompleteIsScannedForEverySplitACancelSetsTheSplitFlagOnceAndAnAdjustedOrderIsRefused()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.User = new clsUser { UserID = Guid.NewGuid() };
            WorkOrderManager manager = new WorkOrderManager(data, data.SchedulerConfiguration);
            ScheduledStatus choice = ScheduledStatus.CompleteShipped;
            // The lambda reads the captured choice when each dialog opens, so changing choice
            // between calls picks a different status.
            Func<Form, DialogResult> choose = dialog =>
            {
                ((ComboBox)dialog.Controls.Find("cboStatus", true).Single()).SelectedItem = choice;
                return DialogResult.OK;
            };

            MessageBoxCloser.Answer(() => manager.ChangeStatus(new WorkOrderList { Order("3001", 1) }), choose);
            // Completion is written once with a "%of%" pattern after the number, covering every
            // split of 3001.
            Assert.Equal(new[] { "complete 3001 %of% as CompleteShipped" }, data.Writes);

            data.Writes.Clear();
            choice = ScheduledStatus.Canceled;
            WorkOrder first = Order("3002 1of2", 1), second = Order("3002 2of2", 1);
            // The shared LineItemID makes the two orders splits of one line. The split flag is
            // expected once, after the first cancel only.
            second.LineItemID = first.LineItemID;
            MessageBoxCloser.Answer(() => manager.ChangeStatus(new WorkOrderList { first, second }), choose);
            Assert.Equal(new[] { "3002 1of2 Scheduled to Canceled", "split flag True", "3002 2of2 Scheduled to Canceled" }, data.Writes);

            data.Writes.Clear();
            bool result = true;
            // Run returns the text of the message shown. An Adjusted order is refused with that
            // message, returns false and writes nothing.
            string refusal = MessageBoxCloser.Run(() => result = manager.ChangeStatus(new WorkOrderList { Order("3003", 1, ScheduledStatus.Adjusted) }));
            Assert.False(result);
            Assert.Equal("Adjusted work orders can not have their status changed.", refusal);
            Assert.Empty(data.Writes);
        }

        [Fact]
        public void AShipMethodChangeIsNotAcceptedBeforeAMethodIsChosen()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            // There is one method, so SelectedIndex 0 picks "Truck".
            data.ShippingMethods.Add(new ShippingMethod { Name = "Truck", ShippingMethodID = Guid.NewGuid() });
            WorkOrderManager manager = new WorkOrderManager(data, data.SchedulerConfiguration);
            bool choose = false, changed = true;
            Func<Form, DialogResult> pressOK = dialog =>
            {
                if (choose)
                    ((ComboBox)dialog.Controls.Find("cboMethod", true).Single()).SelectedIndex = 0;
                ((Button)dialog.AcceptButton).PerformClick();
                // The dialog's own result is OK only if pressing its accept button closed it that
                // way. Anything else is reported as Cancel, so with no method chosen the change
                // returns false.
                return dialog.DialogResult == DialogResult.OK ? DialogResult.OK : DialogResult.Cancel;
            };

            MessageBoxCloser.Answer(() => changed = manager.ChangeShipMethod(new WorkOrderList { Order("4001", 1) }), pressOK);
            Assert.False(changed);

            choose = true;
            MessageBoxCloser.Answer(() => changed = manager.ChangeShipMethod(new WorkOrderList { Order("4001", 1) }), pressOK);
            Assert.True(changed);
        }
    }
}
