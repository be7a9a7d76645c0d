/*
 * Drives the capacity screen and the change start dialog through their setup methods and their
 * child controls, which are found by name. The data access subclasses answer from fixed rows.
 * CapacityData records each procedure call as text, so a test can check what the screen asked for,
 * and returns the tables the screen fills its pool tree and grid from. Each configuration is
 * written as an encrypted file in a fresh temporary folder and read back. The folder is deleted
 * before the configuration is passed to Initialize.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.GroupGrid;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Tests
{
    /// <summary>The capacity screen (MainCapacityControl) as the main window sets it up (Initialize), on the labor pools and capacity rows handed in.</summary>
    public class CapacityScreenTests
    {
        /// <summary>The scheduler database's answer to the capacity procedures: two labor pools, one stored capacity view, three assemblies.</summary>
        private class CapacityData : BaseDataAccess
        {
            /// <summary>
            /// Each query and view request in the order made: the procedure name followed by its
            /// parameters, joined by spaces.
            /// </summary>
            public readonly List<string> Calls = new List<string>();

            /// <summary>
            /// Answers the screen's procedure calls. Every procedure gets an empty table except the
            /// two the capacity screen is expected to call.
            /// </summary>
            protected override DataTable Query(string procedure, params object[] parameters)
            {
                // Dates are written as yyyy-MM-dd so the assertions don't depend on time of day or
                // culture. A null or empty value leaves only its separating space, as after
                // @AssemblyInstructions in the expected call.
                Calls.Add(procedure + " " + string.Join(" ", parameters.Select(p => p is DateTime ? ((DateTime)p).ToString("yyyy-MM-dd") : Convert.ToString(p))));
                DataTable table = new DataTable();
                if (procedure == "GetLaborPoolsList")
                {
                    table.Columns.Add("LaborPoolID", typeof(int));
                    table.Columns.Add("Name");
                    // The pools come back out of name order, Glazing before Cutting. The test
                    // expects the tree to list Cutting first.
                    table.Rows.Add(4, "Glazing");
                    table.Rows.Add(2, "Cutting");
                }
                else if (procedure == "FillCapacityViewItems")
                {
                    foreach (string column in new[] { "LaborPool", "WorkOrderNumber", "Hours", "Hold", "StartDateAutoOverRide" })
                        table.Columns.Add(column);
                    // All values are strings, while the view declares Hours as double. The
                    // expected group totals show they are summed as numbers: Cutting is 2.5 + 1.25
                    // = 3.75.
                    table.Rows.Add("Cutting", "100-1", "2.5", "False", "True");
                    // The only row with Hold set, and the one the test expects painted yellow.
                    table.Rows.Add("Glazing", "100-2", "4", "True", "True");
                    table.Rows.Add("Cutting", "100-3", "1.25", "False", "True");
                }
                return table;
            }

            public override ArrayList GetAllViews(ViewTypes ViewType)
            {
                Calls.Add("GetAllViews " + ViewType);
                // The single stored view is the default, so the screen uses it. It groups by labor
                // pool, sorts by work order and sums hours per group.
                BaseView view = new BaseView { Name = "Capacity", Default = true, ViewType = ViewTypes.Capacity };
                view.Fields.Add(new ViewField { ID = 1, Name = "Labor Pool", BackendName = "LaborPool", IsGroup = true });
                view.Fields.Add(new ViewField { ID = 2, Name = "Work Order", BackendName = "WorkOrderNumber", DefaultSortIndex = 0 });
                view.Fields.Add(new ViewField { ID = 3, Name = "Hours", BackendName = "Hours", ColumnType = typeof(double), SummaryType = ViewFieldSummaryType.NumericSum });
                return new ArrayList { view };
            }
        }

        /// <summary>A scheduler configuration read from an encrypted file with no settings of its own.</summary>
        private static SchedulerConfiguration Configuration()
        {
            // A unique folder per call keeps tests from reading each other's configuration files.
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                // The folder is removed even when encrypting or reading throws, so the returned
                // configuration is used after its file is gone.
                Directory.Delete(folder, true);
            }
        }

        private static MainCapacityControl Capacity(BaseDataAccess data)
        {
            MainCapacityControl control = new MainCapacityControl();
            // Initialize is where pools and views are read from data: the test reads the filled
            // pool tree as soon as this returns.
            control.Initialize(new clsApplicationObject { User = new clsUser { UserName = "planner" } }, data, Configuration(), true);
            return control;
        }

        [Fact]
        public void FindFillsTheDefaultCapacityViewForAllLaborPoolsGroupedByPoolWithTheirHoursTotalledAndHeldRowsYellow()
        {
            CapacityData data = new CapacityData();
            using (MainCapacityControl control = Capacity(data))
            {
                TreeView pools = (TreeView)control.Controls.Find("tvLaborPools", true)[0];
                // The root node is selected after Initialize, with the pools under it in name
                // order.
                Assert.Equal("All Labor Pools", pools.SelectedNode.Text);
                Assert.Equal(new[] { "Cutting", "Glazing" }, pools.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));

                DateTimePicker from = (DateTimePicker)control.Controls.Find("dtStartDate", true)[0];
                DateTimePicker to = (DateTimePicker)control.Controls.Find("dtEndDate", true)[0];
                from.Value = new DateTime(2026, 3, 2);
                to.Value = new DateTime(2026, 3, 6);
                // The dates are set first because RefreshControl issues the FillCapacityViewItems
                // search with them.
                control.RefreshControl();

                // The root node searches every pool (0) between the two dates by schedule start date (0).
                Assert.Contains("FillCapacityViewItems @StartDate 2026-03-02 @EndDate 2026-03-06 @DateType 0 @LaborPoolID 0 @AssemblyInstructions ", data.Calls);
                GroupGridControl grid = (GroupGridControl)control.Controls.Find("grid", true)[0];
                // Each group header reads the pool with its row count, an empty work order and the
                // summed hours. Cutting has two rows, 2.5 + 1.25 = 3.75, and Glazing has one of 4.
                // Within a group, rows follow work order number.
                Assert.Equal(new[] { "Cutting (2)||3.75", "Cutting|100-1|2.5", "Cutting|100-3|1.25", "Glazing (1)||4", "Glazing|100-2|4" },
                    grid.Rows.Select(row => string.Join("|", Enumerable.Range(0, 3).Select(c => row.Cells[c].Value))));
                // Row 4 is 100-2, the held row; row 1 is 100-1, which is not held.
                Assert.Equal(System.Drawing.Color.Yellow, grid.Rows[4].Cells[0].BackColor);
                Assert.NotEqual(System.Drawing.Color.Yellow, grid.Rows[1].Cells[0].BackColor);
            }
        }
    }
}

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Tests
{
    /// <summary>The change start dialog (FormChangeStart), as the capacity screen sets it up for a work order line, with the start date warning on.</summary>
    public class ChangeStartTests
    {
        /// <summary>
        /// Answers only the work order lookup, with a ship date of the 20th whatever the ID asked
        /// for.
        /// </summary>
        private class WorkOrderData : BaseDataAccess
        {
            public override TormeVex.Scheduling.WorkOrder GetWorkOrderByWorkOrderID(int WorkOrderID)
            {
                return new TormeVex.Scheduling.WorkOrder { WorkOrderID = WorkOrderID, PlanShipDate = new DateTime(2026, 3, 20) };
            }
        }

        [Fact]
        public void AStartWithinTheShipDateBufferIsRefusedAndAnEarlierOneIsTakenWithItsShiftAndDaysMoved()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            SchedulerConfiguration config;
            try
            {
                // The warning is on and the buffer before the plan ship date is three days.
                new Encryption().Encrypt("<scheduler><config EnableChangeStartWarning=\"true\" ShipDateBufferDays=\"3\" SchedulerChangeStartDateOptions=\"1\" /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                config = new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
            NameIntList shifts = new NameIntList { new NameInt { ID = 1, Name = "Day" }, new NameInt { ID = 2, Name = "Night" } };
            // The start before any change: the 10th at 08:00.
            DateTime initial = new DateTime(2026, 3, 10, 8, 0, 0);

            WorkOrderData data = new WorkOrderData();
            data.Initialize("", "", "", Guid.Empty, config, null, "");
            using (FormChangeStart form = new FormChangeStart())
            {
                // The 2 after the initial start is expected back as Night, the shift with ID 2.
                // Work order 41 is the one whose ship date is checked.
                form.Initialize(shifts, initial, 2, config, data, null, new clsApplicationObject { User = new clsUser() }, null,
                    new List<IViewTag> { new WorkOrderViewTag { SequenceID = 41, WorkOrderID = 41 } }, new List<int> { 41 });
                // Shown so that PerformClick on OK, which needs a selectable button, reaches its
                // handler.
                form.Show();
                DateTimePicker start = (DateTimePicker)form.Controls.Find("dtStartDate", true)[0];
                Button ok = (Button)form.Controls.Find("btnOK", true)[0];

                // The 17th plus the three buffer days lands on the ship date, the 20th. So OK is
                // refused with the warning, and the dialog result stays None.
                start.Value = new DateTime(2026, 3, 17, 8, 0, 0);
                Assert.Equal("Adjusting the start dates would cause one or more of the work order schedule start dates to occur on or after the work order plan ship date.",
                    MessageBoxCloser.Run(() => ok.PerformClick()));
                Assert.Equal(DialogResult.None, form.DialogResult);

                // The 16th plus three is the 19th, before the ship date, so OK is taken.
                start.Value = new DateTime(2026, 3, 16, 8, 0, 0);
                ok.PerformClick();
                Assert.Equal(DialogResult.OK, form.DialogResult);
                Assert.Equal(new DateTime(2026, 3, 16, 8, 0, 0), form.StartDate);
                // From the 10th to the 16th is six days; the time of day is unchanged.
                Assert.Equal(6, form.DaysChanged);
                Assert.Equal("Night", form.Shift.Name);
            }
        }
    }
}
