using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Security;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET.ToUser;
using ZALDETIA.User;
using Xunit;

namespace ZALDETIA.SchedulerNET.ShippingRevised.Tests
{
    /// <summary>The two dialogs over a shipment's work orders: removing or moving them (RemoveWorkOrders) and
    /// completing the shipment with what is not loaded (frmShipmentComplete), on rows handed in.</summary>
    public class ShipmentCompletionTests
    {
        /// <summary>The open shipments and the back order reasons, in place of the scheduler database.</summary>
        private class CompletionData : BaseDataAccess
        {
            public ShipmentStatus[] Asked;

            public override ShipmentList GetShipments(ShipmentStatus[] Statuses)
            {
                Asked = Statuses;
                return new ShipmentList
                {
                    new Shipment { ID = 7, ShipmentNumber = 1007, Name = "Monday" },
                    new Shipment { ID = 9, ShipmentNumber = 1009, Name = "Friday" }
                };
            }

            public override DataSet LoadAllBackOrderReasons()
            {
                DataSet reasons = new DataSet();
                DataTable table = reasons.Tables.Add("BackOrderReasons");
                table.Columns.Add("BackOrderReasonID", typeof(int));
                table.Columns.Add("Reason");
                table.Rows.Add(4, "Damaged");
                table.Rows.Add(5, "Short");
                return reasons;
            }
        }

        private static CompletionData Data(string Settings)
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config " + Settings + " /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                CompletionData data = new CompletionData();
                data.Initialize("", "", "", Guid.Empty, new SchedulerConfiguration(folder, ""), null, "");
                return data;
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private static WorkOrderGroup Group(string Number, double Quantity, double Loaded, bool FinishPlanning = false)
        {
            WorkOrderGroup group = new WorkOrderGroup { ID = Guid.NewGuid(), Quantity = Quantity, QuantityLoaded = Loaded, IsFinishPlanning = FinishPlanning };
            group.WorkOrders.Add(new WorkOrder { WorkOrderID = int.Parse(Number), WorkOrderNumber = Number });
            return group;
        }

        private static clsApplicationObject Application()
        {
            return new clsApplicationObject { User = new clsUser { UserName = "shipper" } };
        }

        /// <summary>
        /// The rows left checked are the work orders that go: moved into the shipment picked among the open ones
        /// (New, ReserveError, ReservePending, the current one left out); an unchecked row's order stays.
        /// </summary>
        [Fact]
        public void TheCheckedWorkOrdersAreMovedIntoTheShipmentPicked()
        {
            CompletionData data = Data("");
            WorkOrderGroupList groups = new WorkOrderGroupList { Group("101", 1, 0), Group("102", 1, 0) };
            using (RemoveWorkOrders dialog = new RemoveWorkOrders())
            {
                dialog.Initialize(data, groups, 7, "1007 - Monday", (int)ShipmentStatus.New, DateTime.MinValue, new List<int>(), Application());
                dialog.Show();
                DataGridView grid = (DataGridView)dialog.Controls.Find("dgvWO", true)[0];
                grid.Rows[1].Cells["colRemove"].Value = false;
                ((RadioButton)dialog.Controls.Find("rbtnMove", true)[0]).PerformClick();
                ComboBox targets = (ComboBox)dialog.Controls.Find("cbxMove", true)[0];
                ((Button)dialog.Controls.Find("btnAccept", true)[0]).PerformClick();

                Assert.Equal(new[] { ShipmentStatus.New, ShipmentStatus.ReserveError, ShipmentStatus.ReservePending }, data.Asked);
                Assert.Equal(1, targets.Items.Count);
                Assert.Equal(DialogResult.Yes, dialog.DialogResult);
                Assert.Equal(2, dialog.StatusWorkOrders);
                Assert.Equal(9, dialog.ShipmentID);
                Assert.True(groups[0].WorkOrders[0].RemoveFromShipment);
                Assert.False(groups[1].WorkOrders[0].RemoveFromShipment);
            }
        }

        /// <summary>A shipment finished planning, where the configuration asks for it, keeps the dialog open until each order going has a reason.</summary>
        [Fact]
        public void RemovingFromAPlannedShipmentWantsABackOrderReason()
        {
            CompletionData data = Data("RequireBackOrderReasonForPlannedShipments=\"true\"");
            WorkOrderGroupList groups = new WorkOrderGroupList { Group("101", 1, 0, true) };
            using (RemoveWorkOrders dialog = new RemoveWorkOrders())
            {
                dialog.Initialize(data, groups, 7, "1007 - Monday", (int)ShipmentStatus.New, DateTime.MinValue, new List<int>(), Application());
                dialog.Show();
                string said = MessageBoxCloser.Run(() => ((Button)dialog.Controls.Find("btnAccept", true)[0]).PerformClick());

                Assert.Equal("A back order reason is required for planned shipments. Please enter a back order reason!", said);
                Assert.Equal(DialogResult.None, dialog.DialogResult);
                Assert.False(groups[0].WorkOrders[0].RemoveFromShipment);
            }
        }

        private static void Accept(frmShipmentComplete Dialog)
        {
            typeof(frmShipmentComplete).GetMethod("btnOK_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Dialog, new object[] { null, EventArgs.Empty });
        }

        /// <summary>
        /// Completing a shipment lists the groups not fully loaded; moving them to another shipment gives each of
        /// them the reason chosen, and none to a group that is loaded.
        /// </summary>
        [Fact]
        public void CompletingAShipmentMovesTheUnloadedOrdersWithTheirReason()
        {
            CompletionData data = Data("");
            Shipment shipment = new Shipment { ID = 7, ShipmentNumber = 1007, Name = "Monday" };
            shipment.WorkOrderGroups.Add(Group("201", 2, 2));
            shipment.WorkOrderGroups.Add(Group("202", 3, 1));
            // Not shown: Mono's grid drops the columns it made from the table once its window is made (see the README).
            using (frmShipmentComplete dialog = new frmShipmentComplete(shipment, data, Application(), data.SchedulerConfiguration))
            {
                ((RadioButton)dialog.Controls.Find("rbtnMoveWO", true)[0]).Checked = true;
                ComboBox reasons = (ComboBox)dialog.Controls.Find("backOrderReasonControl1", true)[0].Controls.Find("cboReason", true)[0];
                reasons.SelectedItem = reasons.Items.Cast<BackOrderReason>().First(r => r.BackOrderReasonID == 5);
                Accept(dialog);

                Assert.Equal(1, dialog.PartiallyLoadedWorkOrderGroupCount);
                Assert.Equal(DialogResult.Yes, dialog.DialogResult);
                Assert.Equal(CompleteShipmentSelection.MoveToShipment, dialog.CompleteShipmentSelection);
                Assert.Equal(9, dialog.ShipmentID);
                Assert.Equal(-1, shipment.WorkOrderGroups[0].BackOrderReasonID);
                Assert.Equal(5, shipment.WorkOrderGroups[1].BackOrderReasonID);
            }
        }

        /// <summary>Where a reason is required, removing the unloaded orders with none chosen is refused and the dialog stays open.</summary>
        [Fact]
        public void CompletingWithoutTheRequiredReasonIsRefused()
        {
            CompletionData data = Data("RequireBackOrderReason=\"true\"");
            Shipment shipment = new Shipment { ID = 7, ShipmentNumber = 1007, Name = "Monday" };
            shipment.WorkOrderGroups.Add(Group("202", 3, 1));
            // Not shown: Mono's grid drops the columns it made from the table once its window is made (see the README).
            using (frmShipmentComplete dialog = new frmShipmentComplete(shipment, data, Application(), data.SchedulerConfiguration))
            {
                ((RadioButton)dialog.Controls.Find("rbtnMove", true)[0]).Checked = true;
                string said = MessageBoxCloser.Run(() => Accept(dialog));

                Assert.Equal("A reason is required when back ordering these work orders / assemblies.", said);
                Assert.Equal(DialogResult.None, dialog.DialogResult);
                Assert.Equal(CompleteShipmentSelection.RemoveFromShipment, dialog.CompleteShipmentSelection);
            }
        }
    }
}
