/*
 * Builds a three-column grid (include tick, read-only display name, descending tick) with one row
 * per sorter, and keeps each SorterStruct in its row's Tag. OK reads the rows back in grid order
 * and adds the sorter's SortByDesc or SortByAsc comparer for each ticked row. ResultSet starts
 * empty and is filled only by the OK click.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's container list, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's capacity screen): the sorts
    /// a view offers, each ticked to take part, ascending or descending; OK gives the chosen
    /// comparers, in the listed order, as ResultSet. The sorts in use come ticked.
    /// </summary>
    public class FormSort : Form
    {
        private readonly DataGridView dgvSorts = new DataGridView { Name = "dgvSorts", Dock = DockStyle.Fill, AllowUserToAddRows = false, RowHeadersVisible = false };

        public ArrayList ResultSet { get; private set; } = new ArrayList();

        public FormSort(IEnumerable<SorterStruct> Sorters, ArrayList CurrentSort)
        {
            Text = "Sort";
            ClientSize = new Size(360, 300);
            StartPosition = FormStartPosition.CenterParent;
            dgvSorts.Columns.Add(new DataGridViewCheckBoxColumn { Name = "chSort", HeaderText = "Sort", Width = 40 });
            dgvSorts.Columns.Add(new DataGridViewTextBoxColumn { Name = "chField", HeaderText = "Field", ReadOnly = true, Width = 200 });
            dgvSorts.Columns.Add(new DataGridViewCheckBoxColumn { Name = "chDescending", HeaderText = "Descending", Width = 80 });
            foreach (SorterStruct sorter in Sorters)
            {
                // Descending is tested first, so a sorter found as its descending comparer opens
                // with both ticks set, and one found under both comparers opens as descending.
                bool descending = CurrentSort.Contains(sorter.SortByDesc);
                // The values follow the column order chSort, chField, chDescending, so adding or
                // reordering columns needs this call changed to match.
                int row = dgvSorts.Rows.Add(descending || CurrentSort.Contains(sorter.SortByAsc), sorter.DisplayName, descending);
                dgvSorts.Rows[row].Tag = sorter;
            }
            // The Click handler fills ResultSet before the modal dialog closes with OK.
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            btnOK.Click += btnOK_Click;
            Controls.Add(dgvSorts);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // Commits a checkbox still in edit, so the last tick the user clicked is already in
            // its cell Value when the loop reads it.
            dgvSorts.EndEdit();
            // A new list on each click, so a second OK does not append the choices twice.
            ResultSet = new ArrayList();
            foreach (DataGridViewRow row in dgvSorts.Rows)
            {
                // Comparing with true.Equals treats a null or non-bool cell Value as unticked
                // instead of throwing on a cast.
                if (true.Equals(row.Cells["chSort"].Value))
                {
                    SorterStruct sorter = (SorterStruct)row.Tag;
                    ResultSet.Add(true.Equals(row.Cells["chDescending"].Value) ? sorter.SortByDesc : sorter.SortByAsc);
                }
            }
        }
    }
}
