/*
 * Checks that LookupTableUiHelper.LoadLookupTablesIntoGrid fills a two-text-column DataGridView
 * with one row per NameID, ordered by ID, and makes the requested table the current row.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex.NameValue;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class LookupTableListTests
    {
        [Fact]
        public void TheLookupTableListShowsEachTablesIDAndNameByIDAndSelectsTheTableAsked()
        {
            using (var form = new Form())
            {
                // The lookup screens' list: an ID and a Name column from the designer, then the tables.
                var grid = new DataGridView();
                grid.Columns.Add(new DataGridViewTextBoxColumn());
                grid.Columns.Add(new DataGridViewTextBoxColumn());
                form.Controls.Add(grid);
                form.Show();

                LookupTableUiHelper.LoadLookupTablesIntoGrid(new List<NameID> { new NameID { ID = 9, Name = "Sills" }, new NameID { ID = 4, Name = "Offsets" } }, grid, true, 9);

                // Given 9 "Sills" and then 4 "Offsets", the rows come out 4 then 9, so the list is
                // ordered by ID rather than kept in input order.
                Assert.Equal(new object[] { 4, "Offsets", 9, "Sills" }, grid.Rows.Cast<DataGridViewRow>().SelectMany(r => new[] { r.Cells[0].Value, r.Cells[1].Value }));
                // Table 9 was requested; after the sort it sits at index 1, and that row is
                // current.
                Assert.Equal(1, grid.CurrentRow.Index);
            }
        }
    }
}
