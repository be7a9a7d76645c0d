using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace ResourceScheduling
{
    /// <summary>
    /// Lists installation charges, read-only: the rows that the table's default view lets through.
    /// </summary>
    public class InstallationChargesForm : Form
    {
        private DataGridView dgvCharges;

        public InstallationChargesForm()
        {
            this.dgvCharges = new DataGridView();
            this.dgvCharges.Name = "dgvCharges";
            this.dgvCharges.Dock = DockStyle.Fill;
            this.dgvCharges.ReadOnly = true;
            this.dgvCharges.AllowUserToAddRows = false;
            this.dgvCharges.AllowUserToDeleteRows = false;
            this.dgvCharges.RowHeadersVisible = false;
            this.dgvCharges.BackgroundColor = SystemColors.Window;
            this.dgvCharges.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;

            this.Text = "Installation Charges";
            this.ClientSize = new Size(520, 300);
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Controls.Add(this.dgvCharges);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            this.CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            this.Controls.Add((Button)this.CancelButton);
        }

        public void Initialize(DataTable charges, Color alternateRowColor)
        {
            this.dgvCharges.DataSource = charges.DefaultView;
            this.dgvCharges.AlternatingRowsDefaultCellStyle.BackColor = alternateRowColor;
        }
    }
}
