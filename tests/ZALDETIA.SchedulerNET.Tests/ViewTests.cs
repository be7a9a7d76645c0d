/*
 * Tests how views filter and sort their rows and how supporting pieces behave. It covers building
 * a filter clause, the filter dialog's effect on a view's rows, multi-field default sorting,
 * numeric work-order sorting, a round trip through an assembly tag's serialization, and printing
 * or viewing stored reports through ViewReportingLogic. Dialogs raised during a test are answered
 * by MessageBoxCloser, which returns what they showed. StoredReports changes one query so that
 * reports come from a table built in the test.
 */
using System.Collections.Generic;
using Xunit;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ViewTests
    {
        [Fact]
        public void FilterClauseJoinsTheColumnsFiltersAndTurnsPlainValuesIntoLike()
        {
            // Criteria and operands alternate in the list. The expected clause uppercases the
            // column name and values. It turns the bare value "'b%'" into LIKE, with a double
            // space before it, turns "IS 'null'" into IS NULL without quotes, and wraps everything
            // in parentheses with a trailing space.
            ViewField field = new ViewField { Filters = new List<string> { "= 'a'", "OR", "'b%'", "AND", "IS 'null'" } };

            Assert.Equal("(NAME = 'A' OR NAME  LIKE 'B%' AND NAME IS NULL) ", ViewHelper.GenerateFilterClause(field, "Name"));
        }

        [Fact]
        public void AViewShowsTheRowsItsColumnFiltersJoinedByOrLetThrough()
        {
            ViewField field = new ViewField { Name = "Status" };
            using (FormAddViewFieldFilter dialog = new FormAddViewFieldFilter(field))
            {
                // The dialog is given the field's list so it can add to it. The criteria box and
                // the Add handler are private, so each pass sets the text and invokes the click
                // handler, as a user would.
                dialog.Filters = field.Filters;
                foreach (string criteria in new[] { "Open", "Hold" })
                {
                    ((System.Windows.Forms.TextBox)typeof(FormAddViewFieldFilter).GetField("textBoxCriteria", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(dialog)).Text = criteria;
                    typeof(FormAddViewFieldFilter).GetMethod("buttonAdd_Click", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(dialog, new object[] { null, System.EventArgs.Empty });
                }
                field.Filters = dialog.Filters;
                // The dialog's operand is copied back so the view filters with it. The assertion
                // below expects both "Open" and "Hold" rows to pass, which means either criterion
                // lets a row through.
                field.FilterOperand = dialog.FilterOperand;
            }
            BaseView view = new BaseView();
            view.Fields.Add(field);
            foreach (string status in new[] { "Open", "Closed", "Hold", "" })
            {
                ViewItem item = new ViewItem();
                item.Fields.Add(new ViewValue(status));
                view.ViewItems.Add(item);
            }

            // Passing true makes the collection apply the field filters, so "Closed" and the empty
            // status are dropped.
            Assert.Equal(new[] { "Open", "Hold" }, System.Linq.Enumerable.Select(view.GenerateToListViewItemCollection(true), row => row.Text));
            field.Filters = new List<string> { "IS NULL" };
            // "IS NULL" is expected to let only the empty status through, so an empty value counts
            // as null here.
            Assert.Equal(new[] { "" }, System.Linq.Enumerable.Select(view.GenerateToListViewItemCollection(true), row => row.Text));
        }

        [Fact]
        public void AViewSortsByItsFieldsDefaultSortWhenAQuoteHeaderColumnIsInIt()
        {
            // The setup screen leaves Mark Carton first and PO descending second; the schedules
            // screen then calls SortMe, and the shipping screen lists DefaultSortFields.
            BaseView view = new BaseView();
            view.Fields.Add(new ViewField { Name = "PO", DefaultSortIndex = 1, DefaultSortOrder = System.Windows.Forms.SortOrder.Descending, ColumnType = typeof(int) });
            view.Fields.Add(new ViewField { Name = "Mark Carton", DBColumnName = "QuoteHeader", DefaultSortIndex = 0, DefaultSortOrder = System.Windows.Forms.SortOrder.Ascending });
            foreach (string[] row in new[] { new[] { "9", "B" }, new[] { "10", "A" }, new[] { "9", "A" } })
            {
                ViewItem item = new ViewItem();
                item.Fields.Add(new ViewValue(row[0]));
                item.Fields.Add(new ViewValue(row[1]));
                view.ViewItems.Add(item);
            }

            // The expected result "10A", "9A", "9B" shows Mark Carton sorting first, ascending,
            // and PO second. PO is descending and compared as an int, so 10 comes before 9 within
            // "A".
            view.SortMe();

            // Both fields, including the one with the QuoteHeader column, are expected in
            // DefaultSortFields.
            Assert.Equal(2, view.DefaultSortFields.Count);
            Assert.Equal(new[] { "10A", "9A", "9B" }, System.Linq.Enumerable.Select(view.ViewItems, i => i.Fields[0].Value + i.Fields[1].Value));
        }

        [Fact]
        public void AViewsWorkOrderNumberColumnSortsItsNumbersAsNumbers()
        {
            WorkOrderView view = WorkOrderView.GenerateDefaultView();
            // Only the WorkOrder-typed column gets a number. Every other column gets an empty
            // value.
            int column = view.Fields.FindIndex(f => f.ColumnType == typeof(TormeVex.Scheduling.WorkOrder));
            foreach (string number in new[] { "10000", "9999" })
            {
                ViewItem item = new ViewItem();
                foreach (ViewField field in view.Fields)
                    item.Fields.Add(new ViewValue(field == view.Fields[column] ? number : ""));
                view.ViewItems.Add(item);
            }

            view.AddSortColumn(view.GetFieldIComparer(column, true));

            // A text sort would put "10000" first. The expected "9999" then "10000" shows the
            // comparer reads the column as numbers.
            Assert.Equal(new[] { "9999", "10000" }, System.Linq.Enumerable.Select(view.GenerateToListViewItemCollection(), row => row.SubItems[column].Text));
        }

        [Fact]
        public void AnAssemblyTagsInstructionsComeBackFromItsSerialization()
        {
            AssemblyToScheduleViewTag tag = new AssemblyToScheduleViewTag();
            tag.AssemblyInstructions.Add(new TormeVex.Scheduling.Instruction { Name = "Glaze", Value = "Yes" });
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(tag.GetSerialization());

            AssemblyToScheduleViewTag loaded = new AssemblyToScheduleViewTag();
            // Loading is expected to return an empty result and to restore the single instruction
            // with its value.
            Assert.Equal("", loaded.LoadSerialization(doc.DocumentElement));
            Assert.Equal("Yes", Assert.Single(loaded.AssemblyInstructions).Value);
        }

        /// <summary>The scheduler database: its stored reports.</summary>
        private class StoredReports : RecordingDataAccess
        {
            /// <summary>
            /// The test fills this table. The override returns it only for
            /// "GetAllScheduleActiveReports" and sends every other procedure to the base recorder.
            /// </summary>
            public System.Data.DataTable Reports = new System.Data.DataTable();

            protected override System.Data.DataTable Query(string procedure, params object[] parameters)
            {
                return procedure == "GetAllScheduleActiveReports" ? Reports : base.Query(procedure, parameters);
            }
        }

        [Fact]
        public void PrintingAStoredReportWithoutAPrinterAsksForOne()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            StoredReports data = new StoredReports();
            // The configuration comes from a separately configured recorder, so this data access
            // shares its scheduler settings.
            data.Initialize("", "", "", System.Guid.Empty, config.SchedulerConfiguration, null, "");
            data.Reports.Columns.Add("Name");
            data.Reports.Columns.Add("Definition");
            data.Reports.Columns.Add("RecordSetPattern");
            // One packing slip report, with a paper size and a record-set pattern, is what
            // GetAllScheduleActiveReports is expected to return.
            data.Reports.Rows.Add("Packing Slip", "<Report PaperWidth=\"8.5\" PaperHeight=\"14\"><Section Type=\"Detail\" /></Report>", "/PackingSlips/PackingSlip");
            System.Collections.ArrayList reports = data.GetAllScheduleActiveReports(true, null, SchedulerActiveReportTypes.PackingSlip);
            string file = System.IO.Path.GetTempFileName();
            ((TormeVex.IActiveReport)reports[0]).DataSourceFileName = file;
            ViewReportingLogic logic = new ViewReportingLogic(data, config.SchedulerConfiguration);

            // The test expects exactly one dialog, titled "Print Packing Slip". Answering it with
            // Cancel is expected to leave logic.DialogResult as Cancel.
            List<string> asked = MessageBoxCloser.Answer(() => logic.PrintReportsWithoutCreatingData(reports), dialog => System.Windows.Forms.DialogResult.Cancel);
            System.IO.File.Delete(file);

            Assert.Equal(new[] { "Print Packing Slip" }, asked);
            Assert.Equal(System.Windows.Forms.DialogResult.Cancel, logic.DialogResult);
        }

        [Fact]
        public void ViewingAReportWhoseExpressionFailsSaysWhyAndShowsNoEmptyReport()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            string file = System.IO.Path.GetTempFileName();
            System.IO.File.WriteAllText(file, "<PackingSlips><PackingSlip /></PackingSlips>");
            SchedulerActiveReport report = new SchedulerActiveReport { Name = "Packing Slip", DataSourceFileName = file, RecordSetPattern = "/PackingSlips/PackingSlip",
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"/PackingSlips/[\" /></Section></Report>" };
            ViewReportingLogic logic = new ViewReportingLogic(config, config.SchedulerConfiguration);

            List<string> said = MessageBoxCloser.Answer(() => logic.ViewReportWithoutCreatingData(report), dialog => System.Windows.Forms.DialogResult.OK);
            System.IO.File.Delete(file);

            // Only one dialog is expected, and it must not be the one named after the report. The
            // failure message is shown instead of an empty report.
            Assert.NotEqual("Packing Slip", Assert.Single(said));
        }
    }
}
