/*
 * Shows one grid row per view field, holding the field's current filters joined by ", ". When the
 * form closes with OK, ApplyFilters splits each row's edited text back into that field's filter
 * list. Rows and fields match only by index, so row i writes Fields[i].
 */
using System;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The filter dialog of the shipping schedule, which the given code lacks: the values each of the view's fields must hold
    /// (comma separated, a comma within a quoted value kept in it); OK writes them into the fields' filters.</summary>
    public class FormSetupViewFilter : Form
    {
        private readonly DataGridView grdFilters = new DataGridView { Name = "grdFilters", Location = new Point(12, 12), Size = new Size(360, 220),
            AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false };

        public IView oView;

        public FormSetupViewFilter(IView View, BaseDataAccess DataAccess)
        {
            oView = View;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(384, 275);
            grdFilters.Columns.Add("Field", "Field");
            grdFilters.Columns.Add("Values", "Values");
            // The field names are read-only, and adding or deleting rows is disabled, which keeps
            // the row count equal to the field count that ApplyFilters relies on.
            grdFilters.Columns[0].ReadOnly = true;
            foreach (ViewField field in View.Fields)
                grdFilters.Rows.Add(field.Name, string.Join(", ", field.Filters));
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(216, 242) };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(297, 242) };
            Controls.AddRange(new Control[] { grdFilters, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // Filters are applied on closing rather than on the button's click, so any close with
            // an OK result writes them, including Enter through AcceptButton.
            FormClosing += (sender, e) => { if (DialogResult == DialogResult.OK) ApplyFilters(); };
        }

        private void ApplyFilters()
        {
            // This commits a cell still being edited, so the last typed value is not lost.
            grdFilters.EndEdit();
            // A comma splits only when an even number of single quotes follows it. For example,
            // "a, 'b,c', d" yields "a", "'b,c'" and "d", with the quotes kept. Pieces are trimmed,
            // empty ones are dropped, and a null cell yields an empty list.
            for (int i = 0; i < oView.Fields.Count; i++)
                oView.Fields[i].Filters = Regex.Split(Convert.ToString(grdFilters.Rows[i].Cells[1].Value), ",(?=(?:[^']*'[^']*')*[^']*$)")
                    .Select(s => s.Trim()).Where(s => s.Length > 0).ToList();
        }
    }
}
