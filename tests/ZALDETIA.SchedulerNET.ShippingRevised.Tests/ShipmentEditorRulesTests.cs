using System;
using System.IO;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;
using TormeVex.Security;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using Xunit;

namespace ZALDETIA.SchedulerNET.ShippingRevised.Tests
{
    public class ShipmentEditorRulesTests
    {
        /// <summary>The lists the shipment editor fills, empty, in place of the scheduler database.</summary>
        private class EditorData : BaseDataAccess
        {
            public List<string> Loads = new List<string>();

            public override void UpdateWOLoadStatus(WorkOrder WorkOrder, ref bool IsLoaded)
            {
                Loads.Add(WorkOrder.WorkOrderNumber + " " + IsLoaded);
            }

            public override ShippingZoneList GetShippingZones()
            {
                return new ShippingZoneList();
            }

            public override ShippingMethodList GetShippingMethods()
            {
                return new ShippingMethodList();
            }

            public override NameGUIDList GetDrivers()
            {
                return new NameGUIDList();
            }

            public override bool CheckShipmentName(string Name)
            {
                return false;
            }

            public override void AddSmartShipment(Shipment Shipment, System.Data.SqlClient.SqlConnection Connection)
            {
                Loads.Add("save " + Shipment.Name + " trailer " + Shipment.TrailerCapacity);
            }

            public override DataTable GetPackagingTypes()
            {
                DataTable types = new DataTable();
                types.Columns.Add("PackagingID", typeof(int));
                types.Columns.Add("Name");
                types.Columns.Add("Weight", typeof(double));
                types.Rows.Add(4, "Crate", 8d);
                return types;
            }

            public override System.Data.SqlClient.SqlConnection GetFENMEROConn()
            {
                return new System.Data.SqlClient.SqlConnection();
            }

            public Shipment Stored;

            public override ShipmentList GetShipments(List<int> ShipmentIDs, System.Data.SqlClient.SqlConnection Connection)
            {
                return new ShipmentList { Stored };
            }

            public override WorkOrder GetWorkOrderByWorkOrderID(int WorkOrderID, System.Data.SqlClient.SqlConnection Connection)
            {
                return new WorkOrder { WorkOrderID = WorkOrderID };
            }

            public override void AddBackOrderReasonToWorkOrders(WorkOrder WorkOrder, int ShipmentID)
            {
            }

            public override int GetClientDropNumber(Guid QuoteID, Guid ClientID)
            {
                return -1;
            }

            public override void AddSmartWOGroup(WorkOrderGroup Group, System.Data.SqlClient.SqlConnection Connection)
            {
                Loads.Add("group " + Group.Quantity + " loaded " + Group.QuantityLoaded);
            }

            public override DataSet LoadAllBackOrderReasons()
            {
                return new DataSet();
            }

            public override int UpdateShipmentStatus(System.Data.SqlClient.SqlConnection Connection, int ShipmentID)
            {
                return 0;
            }

            /// <summary>The user whose parent branches are North (3) and South (5); every other user has none.</summary>
            public readonly Guid BranchUser = Guid.NewGuid();

            /// <summary>The locations of every branch.</summary>
            public override DataTable GetBranches()
            {
                DataTable locations = new DataTable();
                locations.Columns.Add("Name");
                locations.Columns.Add("BranchID", typeof(int));
                locations.Rows.Add("North dock", 31);
                locations.Rows.Add("West dock", 71);
                return locations;
            }

            public override DataSet GetUserParentBranches(Guid UserID)
            {
                DataSet branches = new DataSet();
                branches.Tables.Add(new DataTable());
                branches.Tables[0].Columns.Add("Name");
                branches.Tables[0].Columns.Add("BranchID", typeof(int));
                if (UserID == BranchUser)
                {
                    branches.Tables[0].Rows.Add("North", 3);
                    branches.Tables[0].Rows.Add("South", 5);
                }
                return branches;
            }
        }

        /// <summary>A scheduler configuration read from an encrypted file with no settings of its own.</summary>
        private static SchedulerConfiguration Configuration(string Settings = "")
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config " + Settings + " /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// The shipment editor's group list sorts a clicked column by that column's type: without the Return column (returned
        /// goods off), the Window Count column is still the sixth and sorts as a number (it took the type of the column after it).
        /// </summary>
        [Fact]
        public void TheWindowCountColumnSortsByNumberWhenTheReturnColumnIsLeftOut()
        {
            Shipment shipment = new Shipment();
            shipment.WorkOrderGroups.Add(new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5001", TotalWindowCount = 10 });
            shipment.WorkOrderGroups.Add(new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5002", TotalWindowCount = 9 });
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, new EditorData(), Configuration(), shipment, true))
            {
                form.Show();
                ListView groups = (ListView)form.Controls.Find("lvWorkOrderGroups", true)[0];
                typeof(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(groups, new object[] { new ColumnClickEventArgs(6) });

                Assert.Equal(new[] { "9", "10" }, groups.Items.Cast<ListViewItem>().Select(i => i.SubItems[6].Text));
            }
        }

        /// <summary>
        /// A group whose window count no one has set yet shows it from its work orders as the editor works it out when orders
        /// are added: a split group's orders' counts added up, an unsplit line's count (per unit) times its quantity.
        /// </summary>
        [Fact]
        public void AGroupsWindowCountIsAnUnsplitLinesCountTimesItsQuantity()
        {
            Shipment shipment = new Shipment();
            WorkOrderGroup line = new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5001", Quantity = 3 };
            line.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "5001", WindowCount = 2, Quantity = 3 });
            WorkOrderGroup split = new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5002", Quantity = 3, SplitFlag = true };
            split.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "5002-1", WindowCount = 2, WorkOrderQty = 2, SplitFlag = true });
            split.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "5002-2", WindowCount = 1, WorkOrderQty = 1, SplitFlag = true });
            shipment.WorkOrderGroups.AddRange(new[] { line, split });
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, new EditorData(), Configuration(), shipment, true))
            {
                form.Show();
                ListView groups = (ListView)form.Controls.Find("lvWorkOrderGroups", true)[0];

                Assert.Equal(new[] { "6", "3" }, groups.Items.Cast<ListViewItem>().Select(i => i.SubItems[6].Text));
            }
        }

        /// <summary>
        /// The sales order and line number columns (type LineItemMasterComparer) sort the master and the line after the dash
        /// as numbers, as the view's CompareLineItemMaster does: "1000-9" before "1000-10", line 9 before line 10.
        /// </summary>
        [Fact]
        public void TheSalesOrderAndLineColumnsSortTheirNumbersAsNumbers()
        {
            Shipment shipment = new Shipment();
            shipment.WorkOrderGroups.Add(new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5001", SalesOrderNumber = "1000-10", LineNumber = "10" });
            shipment.WorkOrderGroups.Add(new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5002", SalesOrderNumber = "1000-9", LineNumber = "9" });
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, new EditorData(), Configuration(), shipment, true))
            {
                form.Show();
                ListView groups = (ListView)form.Controls.Find("lvWorkOrderGroups", true)[0];
                foreach (int column in new[] { 1, 2 })
                {
                    typeof(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(groups, new object[] { new ColumnClickEventArgs(column) });
                    Assert.Equal(new[] { "5002", "5001" }, groups.Items.Cast<ListViewItem>().Select(i => i.Text));
                }
            }
        }

        /// <summary>
        /// A new packaging type on a group takes the old packaging's weight out of each work order's total and puts the new one's
        /// in (per unit, times the quantity), and the details tab flags the load once it passes the trailer's capacity.
        /// </summary>
        [Fact]
        public void ANewPackagingTypeReweighsTheOrdersAndTheLoadPastTheTrailersCapacityIsFlagged()
        {
            Shipment shipment = new Shipment { TrailerCapacity = 100 };
            WorkOrderGroup group = new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5001", Quantity = 3 };
            group.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "5001", TotalWeight = 50, PackagingWeight = 5, Quantity = 2 });
            group.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "5002", TotalWeight = 45, Quantity = 1 });
            shipment.WorkOrderGroups.Add(group);
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner", SecurityXML = "<ZALDETIASecurity><MPShpPackagingType Value=\"1\" /></ZALDETIASecurity>" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, new EditorData(), Configuration("ShipmentOverCapacity=\"true\""), shipment, true))
            {
                form.Show();
                TextBox weight = (TextBox)form.Controls.Find("txtWOWeight", true)[0];
                ErrorProvider overload = (ErrorProvider)typeof(ShipmentDetails).GetField("errorProvider1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form.Controls.Find("shipmentDetails1", true)[0]);
                Assert.Equal("95", weight.Text);
                Assert.Equal("", overload.GetError(weight));

                ListView groups = (ListView)form.Controls.Find("lvWorkOrderGroups", true)[0];
                groups.Items[0].Selected = true;
                MessageBoxCloser.Answer(() => groups.ContextMenuStrip.Items["miPackagingType"].PerformClick(), dialog => DialogResult.OK);

                Assert.Equal(new[] { 56d, 53d }, group.WorkOrders.Select(o => o.TotalWeight));
                Assert.Equal("109", weight.Text);
                Assert.Equal("Overload Capacity !", overload.GetError(weight));
            }
        }

        /// <summary>
        /// A window group's quantity loaded adds each entry to what is loaded, and an entry marks the first unloaded work order
        /// of just that quantity; once the whole quantity is loaded, every order is marked.
        /// </summary>
        [Fact]
        public void AWindowGroupIsLoadedInStepsOneWorkOrderOfTheEnteredQuantityAtATime()
        {
            Shipment shipment = new Shipment();
            WorkOrderGroup group = new WorkOrderGroup { ID = Guid.NewGuid(), WorkOrderGroupNumber = "5001", Quantity = 4, ConfiguratorTypes = ConfiguratorTypes.Window };
            group.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "A", WorkOrderQty = 2 });
            group.WorkOrders.Add(new WorkOrder { WorkOrderNumber = "B", WorkOrderQty = 2 });
            shipment.WorkOrderGroups.Add(group);
            EditorData data = new EditorData();
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner", SecurityXML = "<ZALDETIASecurity><MPShpLoadQty Value=\"1\" /></ZALDETIASecurity>" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, Configuration(), shipment, true))
            {
                form.Show();
                ListView groups = (ListView)form.Controls.Find("lvWorkOrderGroups", true)[0];
                foreach (int entered in new[] { 2, 2 })
                {
                    groups.Items[0].Selected = true;
                    MessageBoxCloser.Answer(() => groups.ContextMenuStrip.Items["miQtyLoaded"].PerformClick(), dialog =>
                    {
                        ((NumericUpDown)dialog.Controls.Find("nudQuantity", true)[0]).Value = entered;
                        return DialogResult.OK;
                    });
                }
            }

            Assert.Equal(4, group.QuantityLoaded);
            Assert.Equal(new[] { "A True", "A True", "B True" }, data.Loads);
        }

        /// <summary>
        /// A work order of a split line dropped on the shipment that already holds it is taken out of its group and added
        /// again: the group's quantity and quantity loaded count it once (its quantity stayed on the group when it was taken out).
        /// </summary>
        [Fact]
        public void AWorkOrderDroppedAgainOnItsShipmentCountsOnceInItsSplitGroup()
        {
            Guid line = Guid.NewGuid();
            Shipment shipment = new Shipment { ID = 3, ShipmentNumber = 7 };
            WorkOrderGroup group = new WorkOrderGroup { ID = Guid.NewGuid(), LineItemID = line, SplitFlag = true, Quantity = 3, QuantityLoaded = 2 };
            group.WorkOrders.Add(new WorkOrder { WorkOrderID = 1, LineItemID = line, SplitFlag = true, WorkOrderQty = 2, IsLoaded = true });
            group.WorkOrders.Add(new WorkOrder { WorkOrderID = 2, LineItemID = line, SplitFlag = true, WorkOrderQty = 1 });
            shipment.WorkOrderGroups.Add(group);
            EditorData data = new EditorData { Stored = shipment };
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner", SecurityXML = "<ZALDETIASecurity><MPShpEditShip Value=\"1\" /></ZALDETIASecurity>" } };
            SchedulerConfiguration configuration = Configuration();
            data.Initialize("", "", "", Guid.Empty, configuration, application.User, "");
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, configuration, shipment, true))
            {
                form.Show();
                AddEditShipmentControl editor = (AddEditShipmentControl)form.Controls.Find("addEditShipmentControl1", true)[0];
                editor.OnRefreshShipment += delegate { };
                WorkOrderList dropped = new WorkOrderList { new WorkOrder { WorkOrderID = 1, LineItemID = line, SplitFlag = true, WorkOrderQty = 2, IsLoaded = true } };
                DragEventArgs drop = new DragEventArgs(new DataObject(dropped), 0, 0, 0, DragDropEffects.All, DragDropEffects.Move);
                MessageBoxCloser.Answer(() => typeof(AddEditShipmentControl).GetMethod("lvWorkOrderGroups_DragDrop", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor, new object[] { null, drop }), dialog => DialogResult.Yes);
            }

            Assert.Equal(new[] { "group 3 loaded 2" }, data.Loads);
        }

        /// <summary>
        /// A shipment saved with a typed-in trailer of no capacity (a new shipment's trailer starts at 0) is saved again as it
        /// stands: its capacity shows as 0 (it showed as nothing, which the trailer tab refused as no number).
        /// </summary>
        [Fact]
        public void AShipmentWithATrailerOfNoCapacityIsSavedAgainAsItStands()
        {
            Shipment shipment = new Shipment { ID = 3, Name = "Route 9", TrailerType = "Flatbed", TrailerCapacity = 0 };
            EditorData data = new EditorData();
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            List<string> said;
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, Configuration(), shipment, true))
            {
                form.Show();
                said = MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), dialog => DialogResult.OK);
            }

            Assert.Empty(said);
            Assert.Equal(new[] { "save Route 9 trailer 0" }, data.Loads);
        }

        /// <summary>
        /// A typed-in trailer capacity that is a number but too large for the shipment's capacity is refused with a message,
        /// as it is typed and on save, and the shipment is not saved (typing it threw).
        /// </summary>
        [Fact]
        public void ATrailerCapacityTooLargeToStoreIsRefusedAndNothingIsSaved()
        {
            Shipment shipment = new Shipment { ID = 3, Name = "Route 9", TrailerType = "Flatbed" };
            EditorData data = new EditorData();
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            List<string> said;
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, Configuration(), shipment, true))
            {
                form.Show();
                said = MessageBoxCloser.Answer(() =>
                {
                    form.Controls.Find("txtCapacity", true)[0].Text = "1e39";
                    ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick();
                }, dialog => DialogResult.OK);
            }

            Assert.Equal(new[] { "Capacity is out of range.", "Capacity is out of range." }, said);
            Assert.Empty(data.Loads);
        }

        /// <summary>A date the user unchecks on an edited shipment is taken off it when the shipment is saved (it stayed).</summary>
        [Fact]
        public void ADateUncheckedOnAnEditedShipmentIsClearedWhenItIsSaved()
        {
            Shipment shipment = new Shipment { ID = 3, Name = "Route 9", TrailerType = "Flatbed", LoadDate = new DateTime(2024, 5, 6) };
            EditorData data = new EditorData();
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, Configuration(), shipment, true))
            {
                form.Show();
                ((DateTimePicker)form.Controls.Find("dtLoadDate", true)[0]).Checked = false;
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick(), dialog => DialogResult.OK);
            }

            Assert.Equal(new[] { "save Route 9 trailer 0" }, data.Loads);
            Assert.Equal(DateTime.MinValue, shipment.LoadDate);
        }

        private static int[] BranchIDs(Control screen)
        {
            return ((DataTable)((ComboBox)screen.Controls.Find("cbxBranches", true)[0]).DataSource).Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r["BranchID"])).ToArray();
        }

        /// <summary>With branch filtering, a shipment's shipping branch is one of the user's parent branches (which its work orders' branches are checked against), after a blank one.</summary>
        [Fact]
        public void AShipmentsShippingBranchIsOneOfTheUsersParentBranches()
        {
            EditorData data = new EditorData();
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner", UserID = data.BranchUser } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, Configuration("BranchFiltering=\"true\""), new Shipment(), false))
            {
                form.Show();
                Assert.Equal(new[] { 0, 3, 5 }, BranchIDs(form));
            }
        }

        /// <summary>The weekly shipment's shipping branch too is one of the user's parent branches.</summary>
        [Fact]
        public void AWeeklyShipmentsShippingBranchIsOneOfTheUsersParentBranches()
        {
            EditorData data = new EditorData();
            using (Form form = new Form())
            {
                WeeklyShipmentDetails details = new WeeklyShipmentDetails();
                form.Controls.Add(details);
                form.Show();
                details.Initialize(data, Configuration("BranchFiltering=\"true\""), new WeeklyShipment(), new clsUser { UserName = "planner", UserID = data.BranchUser });
                Assert.Equal(new[] { 0, 3, 5 }, BranchIDs(details));
            }
        }
}
}
