/*
 * Exercises the tracking window, TrackingDisplayControl, through its searches and drill-downs, and
 * through the components list that opens it. A TrackingDataAccess subclass answers each stored
 * procedure with the tables set for it and records the procedure with its first value. A
 * BaseDataAccess subclass serves the scheduler side and records every value it is given. Each test
 * hosts the control on a shown form, initializes it, searches, and reads back the visible list and
 * the status-strip crumbs, raising protected or private handlers by reflection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET.Tracking;
using ZALDETIA.TrackingShared;
using ZALDETIA.User;
using ZALDETIA.View;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The tracking window on the rows handed in, and the components list opening it.</summary>
    public class TrackingWindowTests
    {
        /// <summary>The tracking database's result sets by stored procedure, in place of the server.</summary>
        private class TrackingData : TrackingDataAccess
        {
            /// <summary>
            /// Tables to return, keyed by procedure name; a procedure that is not listed gets an
            /// empty DataSet.
            /// </summary>
            public readonly Dictionary<string, DataTable[]> Results = new Dictionary<string, DataTable[]>();
            /// <summary>
            /// One entry per call: the procedure plus parameters[1], the value of the first
            /// name/value pair.
            /// </summary>
            public readonly List<string> Asked = new List<string>();

            public TrackingData() : base("", 0, 0, 30, null, false)
            {
            }

            protected override DataSet QuerySet(string procedure, params object[] parameters)
            {
                Asked.Add(procedure + " " + parameters[1]);
                DataSet result = new DataSet();
                DataTable[] tables;
                if (Results.TryGetValue(procedure, out tables))
                    foreach (DataTable table in tables)
                        result.Tables.Add(table.Copy());
                return result;
            }
        }

        /// <summary>
        /// Builds a table from a column spec such as "ID:System.Int32,Name", where a column without
        /// ":" is a string. Type.GetType needs the full type name, such as System.Guid.
        /// </summary>
        private static DataTable Rows(string columns, params object[][] rows)
        {
            DataTable table = new DataTable();
            foreach (string column in columns.Split(','))
            {
                string[] nameType = column.Split(':');
                table.Columns.Add(nameType[0], nameType.Length > 1 ? Type.GetType(nameType[1]) : typeof(string));
            }
            foreach (object[] row in rows)
                table.Rows.Add(row);
            return table;
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        /// <summary>
        /// Each view keeps its own lvItems list, and the one whose parent is visible is the current
        /// view. Single throws if none, or more than one, is visible.
        /// </summary>
        private static ListView VisibleList(Control window)
        {
            return window.Controls.Find("lvItems", true).Cast<ListView>().Single(list => list.Parent.Visible);
        }

        /// <summary>
        /// Unavailable items and items with empty text are left out, so only the crumbs in use are
        /// joined with " &gt; ".
        /// </summary>
        private static string Crumbs(Control window)
        {
            return string.Join(" > ", Find<StatusStrip>(window, "statusStripView").Items.Cast<ToolStripItem>().Where(i => i.Available && i.Text != "").Select(i => i.Text));
        }

        /// <summary>
        /// The user's security XML sets MPEditWO to 1, and the application configuration is a
        /// default clsApplicationConfiguration.
        /// </summary>
        private static clsApplicationObject AppObject()
        {
            return new clsApplicationObject
            {
                AppConfig = new clsApplicationConfiguration(),
                User = new clsUser { UserName = "planner", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><MPEditWO Value=\"1\" /></ZALDETIASecurity>" }
            };
        }

        /// <summary>
        /// A line item search shows the line item's work orders; opening one drills down to the work order and its
        /// assemblies, opening an assembly to the assembly view; the crumbs name each level.
        /// </summary>
        [Fact]
        public void ALineItemsWorkOrdersAndAssembliesAreShownAndDrilledInto()
        {
            Guid quote = Guid.NewGuid(), line = Guid.NewGuid();
            TrackingData data = new TrackingData();
            // The line item search returns two tables: the line item itself, then its two work
            // orders, IDs 7 and 8.
            data.Results["GetLineItemNumBased"] = new[]
            {
                Rows("LineItemID:System.Guid,QuoteID:System.Guid,SalesOrderNumber,LineItemMasterNumber:System.Int32,LineNumber:System.Int32,Description",
                    new object[] { line, quote, "SO-9", 100, 1, "Casement" }),
                Rows("WorkOrderID:System.Int32,WorkOrderNumber,Quantity:System.Double", new object[] { 7, "5001 1of2", 1.0 }, new object[] { 8, "5001 2of2", 1.0 })
            };
            // Work order 8 with its sales order and line item number 1, followed by its two
            // assemblies, Frame (12) and Sash (13).
            data.Results["GetWorkOrderIDBased"] = new[]
            {
                Rows("WorkOrderID:System.Int32,WorkOrderNumber,SalesOrderNumber,LineItemNumber:System.Int32,QuoteID:System.Guid,LineItemID:System.Guid",
                    new object[] { 8, "5001 2of2", "SO-9", 1, quote, line }),
                Rows("AssemblyID:System.Int32,AssemblyName,Description", new object[] { 12, "Frame", "Oak" }, new object[] { 13, "Sash", "Glazed" })
            };
            data.Results["GetAssembly"] = new[] { Rows("AssemblyID:System.Int32,AssemblyName", new object[] { 13, "Sash" }) };
            RecordingDataAccess bda = RecordingDataAccess.Configured("");
            using (Form form = new Form())
            using (TrackingDisplayControl window = new TrackingDisplayControl { Dock = DockStyle.Fill })
            {
                form.Controls.Add(window);
                form.Show();
                window.Initialize(bda, data, bda.SchedulerConfiguration, AppObject());

                // Search type 1 is the line item search; the crumbs first name the line item as
                // typed, 100-1.
                window.DoSearch(1, "100-1");
                Assert.Equal(new[] { "5001 1of2", "5001 2of2" }, VisibleList(window).Items.Cast<ListViewItem>().Select(i => i.Text));
                Assert.Equal("SO# SO-9 > LI 100-1", Crumbs(window));

                ListView list = VisibleList(window);
                list.Items[1].Selected = true;
                // OnItemActivate is protected, so it is invoked by reflection to raise
                // ItemActivate for the selected second item.
                typeof(ListView).GetMethod("OnItemActivate", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(list, new object[] { EventArgs.Empty });
                Assert.Equal(new[] { "Frame", "Sash" }, VisibleList(window).Items.Cast<ListViewItem>().Select(i => i.Text));
                // After drilling in, the line item crumb shows LineItemNumber 1 from the work
                // order's result instead of the typed 100-1.
                Assert.Equal("SO# SO-9 > LI 1 > WO# 5001 2of2", Crumbs(window));

                list = VisibleList(window);
                list.Items[1].Selected = true;
                typeof(ListView).GetMethod("OnItemActivate", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(list, new object[] { EventArgs.Empty });
                // The typed number reaches the procedure as "100-1 1of". Opening the assembly asks
                // for assembly 13 and then for work order 8 again, and Take(4) leaves any later
                // calls unchecked.
                Assert.Equal(new[] { "GetLineItemNumBased 100-1 1of", "GetWorkOrderIDBased 8", "GetAssembly 13", "GetWorkOrderIDBased 8" }, data.Asked.Take(4));
                Assert.Equal("SO# SO-9 > LI 1 > WO# 5001 2of2 > Assembly Sash", Crumbs(window));
            }
        }

        /// <summary>
        /// A sequence search shows the sequence with the master schedule it is on; its paperwork on that schedule offers
        /// the schedule's assembly paperwork reports in the report chooser.
        /// </summary>
        [Fact]
        public void ASequencesPaperworkOffersItsSchedulesAssemblyPaperwork()
        {
            TrackingData data = new TrackingData();
            // Sequence 41, number 1001, of work order 8 and of assembly 13, Sash.
            data.Results["GetAssemblySequenceNumBased"] = new[] { Rows("AssemblySequenceID:System.Int32,SequenceNumber:System.Int32,WorkOrderID:System.Int32,WorkOrderNumber,SalesOrderNumber,LineItemNumber:System.Int32,AssemblyID:System.Int32,AssemblyName",
                new object[] { 41, 1001, 8, "5001 2of2", "SO-9", 1, 13, "Sash" }) };
            // The schedules of the work order's assembly: sequence 41 on master schedule 3, Saws,
            // with status 1, and sequence 42 on schedule 4, Glazing, with status 0.
            data.Results["GetAssemblySequenceSchedulesForWorkOrderAndAssembly"] = new[] { Rows("AssemblySequenceID:System.Int32,MasterScheduleID:System.Int32,MasterScheduleName,Status:System.Int32",
                new object[] { 41, 3, "Saws", 1 }, new object[] { 42, 4, "Glazing", 0 }) };
            // This data access records every scheduler call, including the report lookup made when
            // paperwork is chosen.
            SchedulerData bda = new SchedulerData();
            bda.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            List<string> offered = new List<string>();
            // Records the title of every open ReportChooser and closes it. ToList takes the
            // matches first, because closing a form changes OpenForms while it would be
            // enumerated.
            EventHandler closeChooser = (sender, e) =>
            {
                foreach (Form open in Application.OpenForms.Cast<Form>().Where(f => f is ReportChooser).ToList())
                {
                    offered.Add(open.Text);
                    open.Close();
                }
            };
            using (Form form = new Form())
            using (TrackingDisplayControl window = new TrackingDisplayControl { Dock = DockStyle.Fill })
            {
                form.Controls.Add(window);
                form.Show();
                window.Initialize(bda, data, bda.SchedulerConfiguration, AppObject());

                window.DoSearch(2, "1001");
                // Search type 2 is the sequence search, and the crumbs climb from the sequence up
                // to its sales order.
                Assert.Equal("SO# SO-9 > LI 1 > WO# 5001 2of2 > Assembly Sash > Sequence# 1001", Crumbs(window));
                // The Saws row's status 1 is expected to be shown as InProduction.
                Assert.Contains("Schedule Saws InProduction", VisibleList(window).Items.Cast<ListViewItem>().Select(i => i.Text + " " + i.SubItems[1].Text));

                ToolStripMenuItem paperwork = (ToolStripMenuItem)VisibleList(window).ContextMenuStrip.Items[0];
                // Only Saws is offered, because it is sequence 41's schedule; Glazing belongs to
                // sequence 42.
                Assert.Equal(new[] { "Saws" }, paperwork.DropDownItems.Cast<ToolStripItem>().Select(i => i.Text));
                // If the click opens the chooser modally, its message loop raises
                // Application.Idle, and the handler closes it so the test does not hang. The
                // handler is removed in finally so that it does not outlive the test.
                Application.Idle += closeChooser;
                try
                {
                    typeof(ToolStripItem).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                        .Invoke(paperwork.DropDownItems[0], new object[] { EventArgs.Empty });
                }
                finally
                {
                    Application.Idle -= closeChooser;
                }
                // Exactly one chooser was opened and closed.
                Assert.Single(offered);
                // The report lookup carries master schedule 3 and the AssemblyPaperwork report
                // type as an int.
                Assert.Contains("GetScheduleReportsForMasterSchedule 3 " + (int)SchedulerActiveReportTypes.AssemblyPaperwork, bda.Asked);
            }
        }

        /// <summary>A sales order number the database doesn't hold is named as not found on the crumb, which is no link, and no view is shown.</summary>
        [Fact]
        public void ASalesOrderNotFoundIsSaidSoAndNoViewIsShown()
        {
            TrackingData data = new TrackingData();
            RecordingDataAccess bda = RecordingDataAccess.Configured("");
            using (Form form = new Form())
            using (TrackingDisplayControl window = new TrackingDisplayControl { Dock = DockStyle.Fill })
            {
                form.Controls.Add(window);
                form.Show();
                window.Initialize(bda, data, bda.SchedulerConfiguration, AppObject());

                // Search type 0 is the sales order search. No tables are set, so
                // GetSalesOrderNumBased returns an empty DataSet.
                window.DoSearch(0, "SO-404");

                ToolStripStatusLabel crumb = (ToolStripStatusLabel)Find<StatusStrip>(window, "statusStripView").Items["toolStripStatusLabelSO"];
                Assert.Equal("SO# SO-404 NOT FOUND", crumb.Text);
                Assert.True(crumb.Visible);
                Assert.False(crumb.IsLink);
                Assert.Equal(new[] { "GetSalesOrderNumBased SO-404" }, data.Asked);
                // No lvItems list is visible, which shows that no view was opened.
                Assert.Empty(window.Controls.Find("lvItems", true).Where(list => list.Parent.Visible));
            }
        }
    
        /// <summary>The components' line items by stored procedure, and the quote number of a line item, in place of the scheduler database.</summary>
        private class SchedulerData : BaseDataAccess
        {
            public readonly List<string> Asked = new List<string>();

            protected override DataTable Query(string procedure, params object[] parameters)
            {
                // Every odd-index parameter is the value after its name, so each call is logged
                // with all its values, for example "GetScheduleReportsForMasterSchedule 3"
                // followed by the report type.
                Asked.Add(procedure + string.Concat(parameters.Where((p, i) => i % 2 == 1).Select(p => " " + p)));
                // Only GetPickListViewItems gets rows: two line items, on work orders 7 and 8,
                // with LineItemID held as a string. Every other query returns an empty table with
                // no columns.
                return procedure == "GetPickListViewItems"
                    ? Rows("LineItemID,WorkOrderID:System.Int32,WorkOrderNumber", new object[] { "5f3b2c1a-0000-4000-8000-000000000001", 7, "5001 1of1" },
                        new object[] { "5f3b2c1a-0000-4000-8000-000000000002", 8, "5002 1of1" })
                    : new DataTable();
            }

            protected override object Scalar(string procedure, params object[] parameters)
            {
                // Logs only the first value and answers every scalar call with the quote number
                // Q-77.
                Asked.Add(procedure + " " + parameters[1]);
                return "Q-77";
            }
        }

        /// <summary>
        /// The components list shows the line items the search finds; View Order on the chosen one opens the tracking
        /// window on its order's number, whose search, with no tracking database here, fails with the connection's error.
        /// </summary>
        [Fact]
        public void TheChosenComponentOpensTheTrackingWindowOnItsOrder()
        {
            SchedulerData data = new SchedulerData();
            RecordingDataAccess configured = RecordingDataAccess.Configured("");
            // The data access gets the configured SchedulerConfiguration before the components
            // list reaches it through ComponentDataAccess.
            data.Initialize("", "", "", Guid.Empty, configured.SchedulerConfiguration, null, "");
            using (Form form = new Form())
            using (ComponentsListViewControl list = new ComponentsListViewControl { Dock = DockStyle.Fill })
            {
                form.Controls.Add(list);
                form.Show();
                list.Initialize(AppObject(), new ComponentDataAccess(data), configured.SchedulerConfiguration);
                // The update is expected to fill the list from the two rows of
                // GetPickListViewItems.
                list.UpdateViewItems(new List<TormeVex.ConfiguratorTypes> { TormeVex.ConfiguratorTypes.ShippedXP }, new FilterList());

                ListView items = Find<ListView>(list, "lvComponents");
                Assert.Equal(2, items.Items.Count);
                items.Items[1].Selected = true;
                // The private handler is invoked by reflection, so its exception arrives wrapped
                // in a TargetInvocationException. ThrowsAny accepts that wrapper, and the real
                // error is its InnerException.
                Exception error = Assert.ThrowsAny<Exception>(() => typeof(ComponentsListViewControl)
                    .GetMethod("menuItemViewOrder_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(list, new object[] { null, EventArgs.Empty }));

                // View Order first looks up the quote number for the LineItemID of the chosen
                // second row.
                Assert.Contains("GetQuoteNumberForLineItemID 5f3b2c1a-0000-4000-8000-000000000002", data.Asked);
                Assert.IsType<InvalidOperationException>(error.InnerException);
                // A stack that reaches GetSalesOrderNumBased shows that the failure came from the
                // tracking window's sales order search.
                Assert.Contains("GetSalesOrderNumBased", error.InnerException.StackTrace);
            }
        }
    }
}
