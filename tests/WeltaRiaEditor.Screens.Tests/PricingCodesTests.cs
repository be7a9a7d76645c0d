/*
 * Exercises the paste, copy, insert and delete buttons on the PricingCodes form's toolbar, for a
 * Model table in the Simple format built over an in-memory data access that returns a fixed
 * attribute record table. Tests reach the grid and toolbar by control name and use the system
 * clipboard, so clipboard text set or read here is what the form sees. Results are checked either
 * through Shown, the visible cells in display order, or through Codes, the pricecode column of the
 * bound DataTable. Hidden columns such as code sit between the shown ones, and pastes are expected
 * to fill only the shown columns.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using WeltaRia;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class PricingCodesTests
    {
        // A Model table in the Simple format shows its price code, two attributes and the price; the
        // grid's other columns stand hidden between them.
        private static PricingCodes ModelTable(params object[][] rows)
        {
            // Every column is text; a short row fills the columns from the left and leaves the
            // rest empty, so { "PC1", null, "RED", "TALL" } sets pricecode, code, attr1 and attr2.
            var records = new DataTable();
            foreach (string column in new[] { "pricecode", "code", "attr1", "attr2", "attr3", "width", "height", "attrvalue", "price", "flddesc", "EffectiveDate", "PriceBook", "BizSegment", "ProdGroupID" })
                records.Columns.Add(column);
            foreach (object[] row in rows)
                records.Rows.Add(row);
            var dataAccess = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetAttributeRecords"] = records;
            return new PricingCodes(WeltaRiaEditor.Tests.EditorMemory.Editor(dataAccess), PricingType.Model,
                new AttributesGroup { GroupType = PricingType.Model, AttributeFormat = AttributesTableFormat.Simple });
        }

        private static DataGridView Grid(Form form)
        {
            return (DataGridView)form.Controls.Find("dataGridAttributeRecords", true)[0];
        }

        private static void Click(Form form, string button)
        {
            ((ToolStrip)form.Controls.Find("toolStripAttributes", true)[0]).Items[button].PerformClick();
        }

        private static string[] Shown(DataGridView grid, int row)
        {
            // Columns are ordered by DisplayIndex, as the user sees them; null and DBNull values
            // convert to empty strings.
            return grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex)
                .Select(c => Convert.ToString(grid[c.Index, row].Value)).ToArray();
        }

        [Fact]
        public void TextPastedFromASpreadsheetFillsTheShownColumnsFromTheCurrentCell()
        {
            using (var form = ModelTable(new object[] { "PC1", null, "RED", "TALL" }))
            {
                form.Show();
                DataGridView grid = Grid(form);
                grid.CurrentCell = grid[grid.Columns["colPricecode"].Index, 0];
                // One tab-separated line with a trailing line break, as a spreadsheet copies a
                // row.
                Clipboard.SetText("PC2\tBLUE\tSHORT\t12\r\n");

                Click(form, "toolStripButtonPaste");

                // Exactly four columns are shown, so the four values fill pricecode, attr1, attr2
                // and price, skipping hidden code.
                Assert.Equal(new[] { "PC2", "BLUE", "SHORT", "12" }, Shown(grid, 0));
            }
        }

        [Fact]
        public void ARowSelectedByItsHeaderIsCopiedWithoutTheHeader()
        {
            using (var form = ModelTable(new object[] { "PC1", null, "RED", "TALL" }))
            {
                form.Show();
                DataGridView grid = Grid(form);
                grid.ClearSelection();
                // The whole row is selected, as a click on its header does.
                grid.Rows[0].Selected = true;
                // Known text on the clipboard first means the check below sees the copy, not
                // left-over text.
                Clipboard.SetText("before");

                Click(form, "toolStripButtonCopy");

                // The copy's first value is the row's price code, where a paste from the current cell puts it.
                Assert.Equal("PC1", Clipboard.GetText().Split('\t')[0]);
            }
        }

        [Fact]
        public void ACopiedRowPastesOverAnotherRowShownColumnForShownColumn()
        {
            // Row 0 carries a value in hidden code and a price of 12; row 1 has only its price
            // code.
            using (var form = ModelTable(new object[] { "PC1", "HIDDEN", "RED", "TALL", null, null, null, "12" }, new object[] { "PC2" }))
            {
                form.Show();
                DataGridView grid = Grid(form);
                grid.ClearSelection();
                grid.Rows[0].Selected = true;
                Click(form, "toolStripButtonCopy");
                grid.CurrentCell = grid[grid.Columns["colPricecode"].Index, 1];

                Click(form, "toolStripButtonPaste");

                // Only shown columns are compared; the hidden code column is not part of the
                // paste's result checked here.
                Assert.Equal(Shown(grid, 0), Shown(grid, 1));
            }
        }

        // The table rows' price codes, in order.
        private static string[] Codes(PricingCodes form)
        {
            // Rows are read from the DataTable in table order, so an insert's position is checked
            // in the data, not just in the grid.
            return ((DataTable)Grid(form).DataSource).Rows.Cast<DataRow>().Select(r => Convert.ToString(r["pricecode"])).ToArray();
        }

        [Fact]
        public void InsertAddsATableRowBeforeTheCurrentRowAndLeavesTheOthers()
        {
            using (var form = ModelTable(new object[] { "PC1" }, new object[] { "PC2" }))
            {
                form.Show();
                DataGridView grid = Grid(form);
                grid.CurrentCell = grid[grid.Columns["colPricecode"].Index, 1];

                Click(form, "toolStripButtonInsertRow");
                // The insert leaves the current cell on the new row, so its price code is set
                // through it.
                grid.CurrentCell.Value = "NEW";

                Assert.Equal(new[] { "PC1", "NEW", "PC2" }, Codes(form));
            }
        }

        [Fact]
        public void CopiedRowsAreInsertedAsTableRowsBeforeTheCurrentRow()
        {
            using (var form = ModelTable(new object[] { "PC1" }, new object[] { "PC2" }))
            {
                form.Show();
                DataGridView grid = Grid(form);
                grid.CurrentCell = grid[grid.Columns["colPricecode"].Index, 1];
                Clipboard.SetText("NEW\tBLUE\r\n");

                Click(form, "toolStripButtonInsertCopiedRows");

                Assert.Equal(new[] { "PC1", "NEW", "PC2" }, Codes(form));
            }
        }

        [Fact]
        public void DeleteMarksTheSelectedRowDeletedForTheSave()
        {
            using (var form = ModelTable(new object[] { "PC1" }, new object[] { "PC2" }))
            {
                form.Show();
                DataGridView grid = Grid(form);
                DataTable records = (DataTable)grid.DataSource;
                // AcceptChanges makes both rows Unchanged; a deleted Added row would be removed
                // from the table instead of being marked Deleted.
                records.AcceptChanges();
                grid.ClearSelection();
                // A single cell is selected, not the row header.
                grid[grid.Columns["colPricecode"].Index, 0].Selected = true;

                Click(form, "toolStripButtonDeleteRow");

                // Row 0 stays in the table as Deleted, so the save can send the delete, and row 1
                // is untouched.
                Assert.Equal(new[] { DataRowState.Deleted, DataRowState.Unchanged }, records.Rows.Cast<DataRow>().Select(r => r.RowState).ToArray());
            }
        }
    }
}
