/*
 * Shows one assembly of a work order in the tracking assembly view and follows its links. A
 * TrackingDataAccess subclass answers the assembly's sequence schedules from memory and records
 * which work order and assembly it was asked for. The view raises DrillDown and ClimbUp with a
 * display option and an ID, and the test collects both in the order they are raised.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Security;
using ZALDETIA.SchedulerNET.Tracking;
using ZALDETIA.TrackingShared;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The tracking view of one assembly of a work order, shown from the schedules handed in.</summary>
    public class TrackingAssemblyViewTests
    {
        /// <summary>The assembly's sequences on their schedules, in place of the tracking database.</summary>
        private class TrackingData : TrackingDataAccess
        {
            /// <summary>
            /// Holds "WorkOrderID/AssemblyID" from the latest request, for example "7/12".
            /// </summary>
            public string Asked;

            public TrackingData() : base("", 0, 0, 30, null, false)
            {
            }

            public override List<AssemblySequenceSchedule> GetAssemblySequenceSchedulesForWorkOrderAndAssembly(int WorkOrderID, int AssemblyID)
            {
                Asked = WorkOrderID + "/" + AssemblyID;
                // Both sequences sit on master schedule 3, Saws. Sequence 1002 has no SubLocation,
                // which leaves an empty cell in its row.
                ZALDETIA.TrackingShared.MasterSchedule saws = new ZALDETIA.TrackingShared.MasterSchedule { MasterScheduleID = 3, MasterScheduleName = "Saws" };
                return new List<AssemblySequenceSchedule>
                {
                    new AssemblySequenceSchedule { Schedule = saws, Status = TormeVex.Scheduling.AssemblyStatus.Complete,
                        AssemblySequence = new AssemblySequence { AssemblySequenceID = 41, SequenceNumber = 1001, Location = "Bay 2", SubLocation = "Rack 4" } },
                    new AssemblySequenceSchedule { Schedule = saws, Status = TormeVex.Scheduling.AssemblyStatus.InProduction,
                        AssemblySequence = new AssemblySequence { AssemblySequenceID = 42, SequenceNumber = 1002, Location = "Bay 3" } }
                };
            }
        }

        /// <summary>
        /// Writes an empty encrypted configuration into a fresh folder, builds the configuration
        /// from it, and deletes the folder in finally. The returned object is then used after its
        /// folder is gone.
        /// </summary>
        private static SchedulerConfiguration Configuration()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// The view lists the work order's sequences of the assembly with their schedule and status; the one chosen drills
        /// down to its sequence, and the sales order link climbs to the sales order view the tracking window shows.
        /// </summary>
        [Fact]
        public void AnAssemblysSequencesAreListedAndTheChosenOneDrillsDown()
        {
            TrackingData data = new TrackingData();
            TormeVex.Scheduling.WorkOrder order = new TormeVex.Scheduling.WorkOrder { WorkOrderID = 7, WorkOrderNumber = "5001", SalesOrderNumber = "SO-9", LineItemNumber = 2, QuoteID = Guid.NewGuid() };
            using (TrackingDisplayAssemblyControl view = new TrackingDisplayAssemblyControl())
            {
                List<Tuple<DisplayOptions, string>> went = new List<Tuple<DisplayOptions, string>>();
                // Both events feed one list so that their order can be checked together.
                view.DrillDown += (display, id) => went.Add(Tuple.Create(display, id));
                view.ClimbUp += (display, id) => went.Add(Tuple.Create(display, id));
                view.Initialize(data, Configuration());
                view.DisplayAssembly(new TormeVex.Scheduling.Assembly { AssemblyID = 12, AssemblyName = "Frame", Description = "Oak frame" }, order);

                DataGridView grid = (DataGridView)view.Controls.Find("dgvAssemblies", true)[0];
                Assert.Equal("7/12", data.Asked);
                // Cells are joined by single spaces, so sequence 1002's empty SubLocation shows as
                // two spaces between "Bay 3" and "Saws".
                Assert.Equal(new[] { "1001 Bay 2 Rack 4 Saws Complete", "1002 Bay 3  Saws InProduction" },
                    grid.Rows.Cast<DataGridViewRow>().Select(r => string.Join(" ", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value))));
                // The line item link shows the work order's LineItemNumber, 2.
                Assert.Equal("2", view.Controls.Find("llLineItemNumber", true)[0].Text);

                grid.Rows[1].Selected = true;
                // The private handlers are reached by reflection. GetDetails is expected to drill
                // down from the selected second row with its AssemblySequenceID 42, not its
                // sequence number 1002.
                typeof(TrackingDisplayAssemblyControl).GetMethod("GetDetails", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(view, null);
                typeof(TrackingDisplayAssemblyControl).GetMethod("llSalesOrderNumber_LinkClicked", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(view, new object[] { null, null });

                // The sales order climb carries the work order's QuoteID as a string.
                Assert.Equal(new[] { Tuple.Create(DisplayOptions.AssemblySequence, "42"), Tuple.Create(DisplayOptions.SalesOrder, order.QuoteID.ToString()) }, went);
            }
        }
    }
}
