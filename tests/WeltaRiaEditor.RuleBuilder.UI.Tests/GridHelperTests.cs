/*
 * Tests iGridHelper's handling of copy, paste and delete on selected cells, its row moving,
 * iGridTextFilterManager's filtering and LookupTableUiHelper's loading of a lookup into a
 * DataGridView, each on a small grid built in the test. Grid makes one string column per key,
 * fills one row per text array and shows the grid on the caller's form. Key sends a key through
 * iGridHelper.KeyDown. The copy and paste tests clear the selection with ClearGridSelections
 * between Ctrl+C and Ctrl+V, so only the cells chosen afterwards are paste targets.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class GridHelperTests
    {
        /// <summary>A shown grid of text columns, one row of texts each.</summary>
        private static iGrid Grid(Form form, string[] keys, params string[][] rows)
        {
            var grid = new iGrid();
            var patterns = new List<iGColPattern>();
            foreach (var key in keys)
                patterns.Add(new iGColPattern { Key = key });
            grid.Cols.AddRange(patterns.ToArray());
            foreach (var col in grid.Cols)
                col.CellStyle.ValueType = typeof(string);
            foreach (var texts in rows)
            {
                var row = grid.Rows.Add();
                // Text i goes to column i, and each test passes exactly one text per key.
                for (int i = 0; i < texts.Length; i++)
                    row.Cells[i].Value = texts[i];
            }
            // The grid is shown before it is returned, because the tests select cells and send
            // keys to a live control.
            form.Controls.Add(grid);
            form.Show();
            return grid;
        }

        private static void Key(iGrid grid, Keys keys)
        {
            // The flag is always false and the remaining four arguments null; only the key changes
            // between calls.
            iGridHelper.KeyDown(grid, new KeyEventArgs(keys), false, null, null, null, null);
        }

        [Fact]
        public void CellsCopiedFromOneRowArePastedIntoAnotherWithCtrlCAndCtrlV()
        {
            using (var form = new Form())
            {
                // Row 0 holds the source texts and row 1 two empty strings, and both cells of row
                // 0 are copied together.
                var grid = Grid(form, new[] { "Name", "Color" }, new[] { "Oak", "Brown" }, new[] { "", "" });
                grid.Cells[0, 0].Selected = true;
                grid.Cells[0, 1].Selected = true;
                Key(grid, Keys.Control | Keys.C);

                // After clearing, only cell (1,0) is selected, yet the pasted block fills both
                // (1,0) and (1,1) with the copied pair.
                iGridHelper.ClearGridSelections(grid, true, true);
                grid.Cells[1, 0].Selected = true;
                Key(grid, Keys.Control | Keys.V);

                Assert.Equal("Oak", grid.Cells[1, 0].Value);
                Assert.Equal("Brown", grid.Cells[1, 1].Value);
            }
        }

        [Fact]
        public void ACopiedCellIsPastedIntoEachSelectedCellButNotALockedOne()
        {
            using (var form = new Form())
            {
                var grid = Grid(form, new[] { "Name" }, new[] { "Oak" }, new[] { "" }, new[] { "" });
                // Row 2 is made read-only through its row CellStyle. Selected along with row 1, it
                // keeps its empty string while row 1 gets "Oak".
                grid.Rows[2].CellStyle.ReadOnly = iGBool.True;
                grid.Cells[0, 0].Selected = true;
                Key(grid, Keys.Control | Keys.C);

                iGridHelper.ClearGridSelections(grid, true, true);
                grid.Cells[1, 0].Selected = true;
                grid.Cells[2, 0].Selected = true;
                Key(grid, Keys.Control | Keys.V);

                Assert.Equal("Oak", grid.Cells[1, 0].Value);
                Assert.Equal("", grid.Cells[2, 0].Value);
            }
        }

        [Fact]
        public void DeleteClearsTheSelectedCellsUnlessTheEditHandlerCancels()
        {
            using (var form = new Form())
            {
                var grid = Grid(form, new[] { "Name", "Color" }, new[] { "Oak", "Brown" });
                grid.Cells[0, 0].Selected = true;
                grid.Cells[0, 1].Selected = true;
                // The handler cancels column 1 only, so Delete sets (0,0) to null and leaves
                // "Brown" in (0,1).
                iGBeforeCommitEditEventHandler keepColor = (s, e) => { if (e.ColIndex == 1) e.Result = iGEditResult.Cancel; };

                // The handler goes in the sixth argument, where Key always passes null.
                iGridHelper.KeyDown(grid, new KeyEventArgs(Keys.Delete), false, null, null, keepColor, null);

                Assert.Null(grid.Cells[0, 0].Value);
                Assert.Equal("Brown", grid.Cells[0, 1].Value);
            }
        }

        [Fact]
        public void PasteWritesTheSelectedCellsUnlessTheEditHandlerCancels()
        {
            using (var form = new Form())
            {
                var grid = Grid(form, new[] { "Name", "Color" }, new[] { "Oak", "Brown" }, new[] { "Ash", "Grey" });
                grid.Cells[0, 0].Selected = true;
                grid.Cells[0, 1].Selected = true;
                Key(grid, Keys.Control | Keys.C);
                iGridHelper.ClearGridSelections(grid, true, true);
                grid.Cells[1, 0].Selected = true;
                // Pasting "Oak","Brown" at (1,0) is cancelled for column 1, so (1,1) keeps its own
                // "Grey" while (1,0) becomes "Oak".
                iGBeforeCommitEditEventHandler keepColor = (s, e) => { if (e.ColIndex == 1) e.Result = iGEditResult.Cancel; };

                iGridHelper.KeyDown(grid, new KeyEventArgs(Keys.Control | Keys.V), false, null, null, keepColor, null);

                Assert.Equal("Oak", grid.Cells[1, 0].Value);
                Assert.Equal("Grey", grid.Cells[1, 1].Value);
            }
        }

        [Fact]
        public void SelectedRowsMoveDownPastHiddenRows()
        {
            using (var form = new Form())
            {
                var grid = Grid(form, new[] { "Name" }, new[] { "A" }, new[] { "B" }, new[] { "C" });
                // Rows A, B and C, with B hidden and A selected: moving down passes the hidden B,
                // and the order ends as B, C, A.
                grid.Rows[1].Visible = false;
                grid.Cells[0, 0].Selected = true;

                Assert.True(iGridHelper.MoveSelectedRowsDown(grid));

                Assert.Equal(new object[] { "B", "C", "A" }, new[] { grid.Cells[0, 0].Value, grid.Cells[1, 0].Value, grid.Cells[2, 0].Value });
                // A second move returns false because the selected row is already last.
                Assert.False(iGridHelper.MoveSelectedRowsDown(grid));
            }
        }

        [Fact]
        public void TypingInTheFilterBoxHidesTheRowsWhoseSearchedColumnsLackTheText()
        {
            // A WindowsFormsSynchronizationContext is installed on this thread before the filter
            // manager is made. The loop below pumps messages with Application.DoEvents so that
            // posted work can run here.
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            using (var form = new Form())
            using (var filterBox = new ToolStripTextBox())
            {
                var grid = Grid(form, new[] { "Name", "Note" }, new[] { "Oak door", "" }, new[] { "Pine", "oak trim" }, new[] { "Maple", "" });
                var filter = new iGridTextFilterManager(grid, filterBox);
                // With the search set by (0, 0), only Name is searched. Row 1's "oak trim" sits in
                // Note, so that row is hidden.
                filter.SetColumnsToSearch(0, 0);

                // "OAK" still matches "Oak door", so case is ignored.
                filterBox.Text = "OAK";
                var until = DateTime.Now.AddSeconds(20);
                // The loop ends once filtering has stopped and row 2 is hidden, or after 20
                // seconds; on timeout the assertion below reports the rows as they stand.
                while ((filter.IsFiltering || grid.Rows[2].Visible) && DateTime.Now < until)
                    Application.DoEvents();

                Assert.Equal(new[] { true, false, false }, new[] { grid.Rows[0].Visible, grid.Rows[1].Visible, grid.Rows[2].Visible });
                filter.SetColumnsToSearch(null);
                // After SetColumnsToSearch(null), ReapplyFilterNow shows row 1 at once, without
                // the wait loop, so its "oak trim" in Note now counts.
                filter.ReapplyFilterNow();
                Assert.True(grid.Rows[1].Visible);
                filter.Dispose();
            }
        }

        [Fact]
        public void ADrawingParameterValuesLookupIsFilledIntoTheGridOneRowARecord()
        {
            var table = new RuleLookupAttrRecordList();
            table.ParentLookup.UseType = RuleLookupUseTypes.DrawingParameterValues;
            // The lookup's first column is the number question "Width" and its second the string
            // drawing parameter "Color".
            var width = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.WindowQuestion, QuestionType = QuestionTypes.Number, QuestionName = "Width" };
            table.ParentLookup.Columns.Add(new RuleLookupColumn(-1, RuleLookupColumnTypes.Question, TemplateTypes.NoTemplate, width));
            table.ParentLookup.Columns.Add(new RuleLookupColumn(-1, RuleLookupColumnTypes.DrawingParam, TemplateTypes.NoTemplate) { ParametricParameterName = "Color", ParametricParameterType = ParametricParameterValueTypes.String });
            // Each record's Attr1 fills the question column and its AttrValue the parameter
            // column, as the expected cells show.
            table.Add(new RuleLookupAttrRecord { Attr1 = "12.5", AttrValue = "Red" });
            table.Add(new RuleLookupAttrRecord { Attr1 = "30", AttrValue = "White" });
            // AllowUserToAddRows false keeps the new-row line out, so Rows[0] and Rows[1] are the
            // two records.
            using (var grid = new DataGridView { AllowUserToAddRows = false })
            {
                // The returned error list must be empty; the null arguments are the method's other
                // inputs.
                var errors = LookupTableUiHelper.LoadNonDimLookupIntoGrid(null, grid, table, null);

                Assert.Empty(errors);
                Assert.Equal(new[] { "Width", "Color" }, new[] { grid.Columns[0].HeaderText, grid.Columns[1].HeaderText });
                // FormattedValue is compared, so "12.5" is checked as the grid displays it.
                Assert.Equal(new object[] { "12.5", "Red", "30", "White" }, new[] { grid.Rows[0].Cells[0].FormattedValue, grid.Rows[0].Cells[1].FormattedValue, grid.Rows[1].Cells[0].FormattedValue, grid.Rows[1].Cells[1].FormattedValue });
            }
        }
    }
}
