/*
 * Tests CtlWorkOrderAssembliesChart, which lays out assemblies on a grid with one column per day
 * and colours the working days that make up each lead time. OneAssembly supplies a one-row
 * DataSet, and Grid finds the control's single DataGridView. Each test calls Initialize and then
 * reads headers, cell values, cell back colours, column colours and the day cells that hold a
 * bitmap.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.TrackingShared.Tests
{
    public class CtlWorkOrderAssembliesChartTests
    {
        // One assembly: started Friday 6 March 2026, three working days of lead time, completed
        // Wednesday the 11th, to ship Thursday the 12th.
        private static DataSet OneAssembly()
        {
            // Columns added by name alone are string columns, so every value below is stored as
            // text.
            DataTable table = new DataTable();
            foreach (string name in new[] { "StartDate", "LeadTime", "Status", "Name", "Description", "ScheduleName", "SequenceNumber", "PlanShipDate", "DateCompleted", "SalesOrderNumber", "WorkOrderNumber", "MasterScheduleID" })
                table.Columns.Add(name);
            // Values go in column order: status 2, sequence "7", ship date 12 March, completion 11
            // March and MasterScheduleID 5.
            table.Rows.Add(new DateTime(2026, 3, 6), 3, 2, "Frame", "Oak frame", "Doors", "7", new DateTime(2026, 3, 12), new DateTime(2026, 3, 11), "SO-1", "WO-1", 5);
            DataSet data = new DataSet();
            data.Tables.Add(table);
            return data;
        }

        private static DataGridView Grid(CtlWorkOrderAssembliesChart chart)
        {
            // Single throws if the control holds no grid or more than one.
            return chart.Controls.OfType<DataGridView>().Single();
        }

        [Fact]
        public void ChartsTheAssemblyOverItsWorkingDaysWithItsCompletionAndShipDays()
        {
            using (var chart = new CtlWorkOrderAssembliesChart())
            {
                chart.Initialize(OneAssembly(), false, false);
                DataGridView grid = Grid(chart);

                // Five fixed columns come first, then one per day from the start on 6 March
                // through the ship date on 12 March, seven in all.
                Assert.Equal(new[] { "Name", "Schedule", "Start Date", "Lead Time", "Status", "03/06", "03/07", "03/08", "03/09", "03/10", "03/11", "03/12" },
                    grid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText));
                DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single();
                // The sequence number is shown in brackets after the name.
                Assert.Equal("Frame [7]", row.Cells["dgcolName"].Value);
                Assert.Equal("Complete", row.Cells["dgcolStatus"].Value);
                // Weekends are off when no exclusion dates are given: Fri, Mon and Tue make the lead time.
                Assert.Equal(new[] { Color.Green, Color.Gray, Color.Gray, Color.Green, Color.Green, Color.Empty, Color.Empty },
                    Enumerable.Range(5, 7).Select(i => row.Cells[i].Style.BackColor));
                // The day columns start at index 5, so 10 is 11 March, the completion day, and 11
                // is 12 March, the ship day.
                Assert.Equal(new[] { 10, 11 }, Enumerable.Range(5, 7).Where(i => row.Cells[i].Value is Bitmap));
            }
        }

        [Fact]
        public void AnAssemblyNotYetCompletedIsChartedInItsStatusColour()
        {
            using (var chart = new CtlWorkOrderAssembliesChart())
            {
                DataSet data = OneAssembly();
                // Status 1 with no completion date is drawn in yellow instead of the completed
                // green.
                data.Tables[0].Rows[0]["Status"] = 1;
                data.Tables[0].Rows[0]["DateCompleted"] = DBNull.Value;
                chart.Initialize(data, false, false);

                DataGridViewRow row = Grid(chart).Rows.Cast<DataGridViewRow>().Single();
                Assert.Equal(new[] { Color.Yellow, Color.Gray, Color.Gray, Color.Yellow, Color.Yellow },
                    Enumerable.Range(5, 5).Select(i => row.Cells[i].Style.BackColor));
            }
        }

        [Fact]
        public void GivenExclusionDatesReplaceWeekendsAndScheduleDatesApplyToTheirSchedule()
        {
            using (var chart = new CtlWorkOrderAssembliesChart())
            {
                var perSchedule = new Dictionary<DateTime, List<int>> { { new DateTime(2026, 3, 10), new List<int> { 5 } } };
                // 9 March is excluded for every schedule, and 10 March only for schedule 5, which
                // is this row's MasterScheduleID. In this call the grid also carries work order
                // and description columns, which moves 6 March to column 8.
                chart.Initialize(OneAssembly(), new List<DateTime> { new DateTime(2026, 3, 9) }, perSchedule, true, true);
                DataGridView grid = Grid(chart);

                DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single();
                Assert.Equal("WO-1", row.Cells["dgcolWorkOrderNum"].Value);
                Assert.Equal("Oak frame", row.Cells["dgcolDesc"].Value);
                // Fri, Sat and Sun now count; Monday is off for all and Tuesday for schedule 5.
                Assert.Equal(new[] { Color.Green, Color.Green, Color.Green, Color.Gray, Color.Gray },
                    Enumerable.Range(8, 5).Select(i => row.Cells[i].Style.BackColor));
                // Whole columns are greyed by the shared list only.
                Assert.Equal(new[] { Color.Gray, SystemColors.ButtonFace },
                    new[] { 11, 12 }.Select(i => grid.Columns[i].DefaultCellStyle.BackColor));
            }
        }
    }
}
