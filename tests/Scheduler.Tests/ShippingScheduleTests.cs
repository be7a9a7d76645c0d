/*
 * Tests the shipping schedule window opened from the Shipping menu: its sales order search, the
 * view it opens on, its filter dialog, column sorting, reports and row colour. Rows come from
 * tables registered in ScreenData.Procedures under GetOrdersWithStatusFiltered, GetViewByName,
 * LoadSearchFilter and GetOrdersWithStatus, and SaveSearchFilter here logs to Writes. Most tests
 * hide the window, check ckxSONumber with 5000 in txtSONumber1 and invoke the search button's
 * OnClick. They then read the control's view, or its private m_oListViewItemList through
 * reflection. Each test disposes the window it opened.
 */
using System.Windows.Forms;
using Xunit;
using System.Linq;
using System.Reflection;

namespace ZALDETIA.SchedulerNET.Tests
{
    public partial class ScreenData
    {
        /// <summary>
        /// Logs only the view ID; the serialization, the delete flag and the tab are ignored.
        /// </summary>
        public override void SaveSearchFilter(string Serialization, int ViewID, bool Delete, CurrentTab Tab)
        {
            Writes.Add("search filter of view " + ViewID);
        }
    }

    /// <summary>The shipping schedule (FormShippingSchedule).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheShippingScheduleOpensFromTheShippingMenuAndListsTheOrdersItsSalesOrderSearchFinds()
        {
            // The search answers with these two rows, in this order.
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber");
            rows.Rows.Add("5001");
            rows.Rows.Add("5002");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            // The filled list paints through user32 (ZALDETIA.Controls.VirtualListView), which Mono lacks: the search button is clicked with the window hidden.
            schedule.Hide();

            // Searches by sales order number 5000. The rows do not depend on it, because Query
            // ignores a registered procedure's parameters.
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            // Button.PerformClick raises Click only for a button that can be selected, which a
            // hidden window's button is not, so the protected OnClick is called through
            // reflection. Answer returns any message texts and closes each dialog with OK.
            var said = MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);
            // The search raised no message box.
            Assert.Empty(said);

            // Each view item's tag carries its row's work order number, in the order the rows
            // came.
            Assert.Equal(new[] { "5001", "5002" }, Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1").View.ViewItems.Select(i => ((ZALDETIA.View.WorkOrderViewTag)i.Tag).WorkOrderNumber));
            // The first status panel names the current view, here Default.
            Assert.Equal("Current View: Default", Find<StatusBar>(schedule, "statusBar1").Panels[0].Text);
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingScheduleOpensOnTheViewItShowedLast()
        {
            // ManageOrder.xml, next to the assembly, holds the view the schedule showed last. It
            // is rewritten here and deleted in finally, so the other tests do not open on view 7.
            string preferences = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(ShippingScheduleControl).Assembly.Location), "ManageOrder.xml");
            // View 7 with a single Work Order field; GetViewByName answers with its definition.
            ZALDETIA.View.BaseView view = new ZALDETIA.View.BaseView { ID = 7, Name = "Rush orders", ViewType = ZALDETIA.View.ViewTypes.SchedulerView };
            view.Fields.Add(new ZALDETIA.View.ViewField { Name = "Work Order", BackendName = "WorkOrderNumber" });
            m_oData.Procedures["GetViewByName"] = ScreenData.Table("Definition");
            m_oData.Procedures["GetViewByName"].Rows.Add(view.GetDefinition());
            // The order search and the saved filter answer with empty tables.
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = ScreenData.Table("WorkOrderNumber");
            m_oData.Procedures["LoadSearchFilter"] = ScreenData.Table("Serialization");
            System.IO.File.Delete(preferences);
            // Names view 7, Rush orders, as the view shown last.
            System.IO.File.WriteAllText(preferences, "<ManageOrderPreferences><view><id>7</id><name>Rush orders</name></view></ManageOrderPreferences>");
            try
            {
                Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
                schedule.Hide();
                // The window opens on the stored view rather than Default.
                Assert.Equal("Rush orders", Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1").View.Name);
                schedule.Dispose();
            }
            finally
            {
                System.IO.File.Delete(preferences);
            }
        }

        [Fact]
        public void TheShippingSchedulesFilterDialogKeepsAClauseWhoseQuotedValueHoldsAComma()
        {
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = ScreenData.Table("WorkOrderNumber");
            m_oData.Procedures["LoadSearchFilter"] = ScreenData.Table("Serialization");
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            ShippingScheduleControl control = Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1");

            // ApplyFilterFillData(false) opens the filter dialog; the callback edits it, and OK
            // applies it.
            MessageBoxCloser.Answer(() => control.ApplyFilterFillData(false), dialog =>
            {
                ((DataGridView)dialog.Controls.Find("grdFilters", true).Single()).Rows[0].Cells[1].Value = "= 'Smith, John', OR, = 'Jones'";
                return DialogResult.OK;
            });

            // Three clauses result, because the quoted comma split nothing.
            Assert.Equal(new[] { "= 'Smith, John'", "OR", "= 'Jones'" }, control.View.Fields[0].Filters);
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesFilterDialogCancelledLeavesTheViewsOwnFilters()
        {
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = ScreenData.Table("WorkOrderNumber");
            m_oData.Procedures["LoadSearchFilter"] = ScreenData.Table("Serialization");
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            ShippingScheduleControl control = Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1");
            // A filter the view already holds before the dialog opens.
            control.View.Fields[0].Filters.Add("= 'Smith'");

            // Cancelling must leave the view's filters as they were.
            MessageBoxCloser.Answer(() => control.ApplyFilterFillData(false), dialog => DialogResult.Cancel);

            Assert.Equal(new[] { "= 'Smith'" }, control.View.Fields[0].Filters);
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesFilterOnAShipDateKeepsTheOrdersOfThatDayWhateverTheirHour()
        {
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber");
            rows.Columns.Add("ShipDate", typeof(System.DateTime));
            // 5001 ships at 14:30 on 5 January and 5002 at 08:00 on 6 January.
            rows.Rows.Add("5001", new System.DateTime(2025, 1, 5, 14, 30, 0));
            rows.Rows.Add("5002", new System.DateTime(2025, 1, 6, 8, 0, 0));
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            m_oData.Procedures["LoadSearchFilter"] = ScreenData.Table("Serialization");
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);
            ShippingScheduleControl control = Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1");

            MessageBoxCloser.Answer(() => control.ApplyFilterFillData(false), dialog =>
            {
                DataGridView grid = (DataGridView)dialog.Controls.Find("grdFilters", true).Single();
                // The filter <= 5 January keeps 5001 although 14:30 is past that day's midnight,
                // and drops 5002, which falls on the next day.
                grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Ship Date").Cells[1].Value = "<= '01/05/2025'";
                return DialogResult.OK;
            });

            // The items the control lists, read from its private field because the hidden window
            // paints no list.
            ListViewItem[] listed = (ListViewItem[])typeof(ShippingScheduleControl).GetField("m_oListViewItemList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(control);
            Assert.Equal(new[] { "5001" }, listed.Select(i => ((ZALDETIA.View.WorkOrderViewTag)i.Tag).WorkOrderNumber));
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesFilterOfAValueWithoutAnOperatorKeepsTheOrdersLikeIt()
        {
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber", "ClientName");
            rows.Rows.Add("5001", "Smith");
            rows.Rows.Add("5002", "Jones");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            m_oData.Procedures["LoadSearchFilter"] = ScreenData.Table("Serialization");
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);
            ShippingScheduleControl control = Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1");

            MessageBoxCloser.Answer(() => control.ApplyFilterFillData(false), dialog =>
            {
                DataGridView grid = (DataGridView)dialog.Controls.Find("grdFilters", true).Single();
                // A value with no operator keeps the rows like it: 'sm%' keeps Smith even though
                // 'sm' is lower case, and drops Jones.
                grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Client Name").Cells[1].Value = "'sm%'";
                return DialogResult.OK;
            });

            ListViewItem[] listed = (ListViewItem[])typeof(ShippingScheduleControl).GetField("m_oListViewItemList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(control);
            Assert.Equal(new[] { "5001" }, listed.Select(i => ((ZALDETIA.View.WorkOrderViewTag)i.Tag).WorkOrderNumber));
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesHeaderClickSortsTheFoundOrdersByThatColumnAndASecondClickReverses()
        {
            // Column 8 of the default view is the line number (LI #, a number).
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber", "LILineNumber");
            // As numbers, 9 comes before 10; as text, "10" would come first, so the expected order
            // tells the two sorts apart.
            rows.Rows.Add("5001", "10");
            rows.Rows.Add("5002", "9");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);

            ShippingScheduleControl control = Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1");
            // The list whose column clicks the control sorts on.
            ListView list = (ListView)control.Controls.Find("listView1", true)[0];
            // The first click sorts ascending by line number, and the second click reverses that
            // order.
            foreach (string[] expected in new[] { new[] { "5002", "5001" }, new[] { "5001", "5002" } })
            {
                // OnColumnClick is protected, so it is called through reflection, with column 8 as
                // the clicked column.
                typeof(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(list, new object[] { new ColumnClickEventArgs(8) });
                ListViewItem[] listed = (ListViewItem[])typeof(ShippingScheduleControl).GetField("m_oListViewItemList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(control);
                Assert.Equal(expected, listed.Select(i => ((ZALDETIA.View.WorkOrderViewTag)i.Tag).WorkOrderNumber));
            }
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesFilterAppliedOverItsSavedFilterKeepsTheFoundOrdersTheFilterLetsThrough()
        {
            // Both columns give each row its work order number, so whichever field comes first can
            // carry the saved filter.
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber", "LIWorkOrderNumber");
            rows.Rows.Add("5001", "5001");
            rows.Rows.Add("5002", "5002");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            m_oData.Procedures["LoadSearchFilter"] = ScreenData.Table("Serialization");
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);
            ShippingScheduleControl control = Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1");
            // The filter the last Apply Filter saved (SaveSearchFilter keeps the view without its rows).
            ZALDETIA.View.IView saved = control.View.CloneMe();
            // Adds = '5001' to the first field whose value in the first listed item is 5001.
            saved.Fields[Enumerable.Range(0, saved.Fields.Count).First(k => ((ZALDETIA.View.ViewItem)control.View.ViewItems[0]).Fields[k].Value == "5001")].Filters.Add("= '5001'");
            // Marks the copy as a search filter before it is serialized into LoadSearchFilter's
            // answer.
            saved.SearchFilter = true;
            m_oData.Procedures["LoadSearchFilter"].Rows.Add(saved.GetSerialization(false));

            // The dialog is accepted unchanged, so only the saved filter decides which orders
            // stay.
            MessageBoxCloser.Answer(() => control.ApplyFilterFillData(false), dialog => DialogResult.OK);

            ListViewItem[] listed = (ListViewItem[])typeof(ShippingScheduleControl).GetField("m_oListViewItemList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(control);
            // The saved filter dropped 5002.
            Assert.Equal(new[] { "5001" }, listed.Select(i => ((ZALDETIA.View.WorkOrderViewTag)i.Tag).WorkOrderNumber));
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesReportsOfItsOrdersReadThoseOrdersByNumber()
        {
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber");
            rows.Rows.Add("5001");
            rows.Rows.Add("5002");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            // An empty answer for the report's order query; Query still logs its second parameter.
            m_oData.Procedures["GetOrdersWithStatus"] = ScreenData.Table("WorkOrderNumber");
            // Report data sources are written to the test's own folder.
            m_oData.SchedulerConfiguration.ReportDataSourcePath = m_sFolder;
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);
            // Clears what the search logged, so only the report's query is left to check.
            m_oData.Writes.Clear();

            // The Reports item hands the chosen orders' tags (ShippingScheduleControl.SelectedOrders) to ViewReporting;
            // Mono's list holds no rows to select (VirtualListView), so the schedule's listed tags are handed as FormShippingSchedule hands them.
            ViewReporting reporting = new ViewReporting(m_oData, Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1").View,
                Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1").GetAllItems, false, m_oData.SchedulerConfiguration, "planner");
            // A single report with GenerateDataSourceOnly set, run here only for the order query
            // it makes.
            reporting.AdvancedPrintReportsForView(new System.Collections.ArrayList { new SchedulerActiveReport { Name = "Orders", GenerateDataSourceOnly = true } });

            // The listed orders' numbers are passed in list order, joined by commas.
            Assert.Equal(new[] { "orders numbered 5001,5002" }, m_oData.Writes);
            schedule.Dispose();
        }

        [Fact]
        public void TheShippingSchedulesRowsKeepTheListsTextColour()
        {
            // FormShippingSchedule passes -1, the "no start date column" of the schedules' GetFontColor, as the rows' font colour.
            System.Data.DataTable rows = ScreenData.Table("WorkOrderNumber");
            rows.Rows.Add("5001");
            m_oData.Procedures["GetOrdersWithStatusFiltered"] = rows;
            Form schedule = (Form)m_oWindow.OpenScreen("Shipping/Shipping Schedule");
            schedule.Hide();
            Find<CheckBox>(schedule, "ckxSONumber").Checked = true;
            Find<TextBox>(schedule, "txtSONumber1").Text = "5000";
            MessageBoxCloser.Answer(() => typeof(Button).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Button>(schedule, "buttonSearch"), new object[] { System.EventArgs.Empty }), dialog => DialogResult.OK);

            ListViewItem[] listed = (ListViewItem[])typeof(ShippingScheduleControl).GetField("m_oListViewItemList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Find<ShippingScheduleControl>(schedule, "shippingScheduleControl1"));
            // Color.White's ARGB value is -1, the value the comment above names, so a row painted
            // with that colour fails here.
            Assert.NotEqual(System.Drawing.Color.White.ToArgb(), listed.Single().ForeColor.ToArgb());
            schedule.Dispose();
        }
    }
}
