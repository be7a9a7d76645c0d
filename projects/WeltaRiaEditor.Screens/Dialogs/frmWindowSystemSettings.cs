/*
 * Loads one window's settings into a DataTable bound to a two-column grid, and writes the grid's
 * edits back through a command builder over the same select. The constructor builds the controls
 * and loads the data at once. Save commits any pending grid edit before the adapter's Update runs.
 * Save leaves the dialog open, and Close ends it with DialogResult.Cancel.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// A window's system settings, which the editor's frmWindow opens (its System Settings button): the
    /// window's `WindowSystemSettings` rows (ID, WindowID, Name, SysValue, as WeltaRia.Data reads them)
    /// listed by name and value, added, changed and deleted, and saved over the brand's catalog
    /// connection as frmWindow saves its window. Written from its caller and WeltaRia.Data's reads.
    /// </summary>
    public class frmWindowSystemSettings : Form
    {
        /// <summary>
        /// One query serves both the fill and the save adapter, so the generated commands cover the
        /// same columns that were loaded.
        /// </summary>
        private const string SelectSql = "select * from WindowSystemSettings where WindowID = @WindowID";
        private readonly int iWindowID;
        private readonly EditorAppObject m_AO;
        private readonly DataGridView grdSettings = new DataGridView { AutoGenerateColumns = false };
        private DataTable m_dtSettings;

        public frmWindowSystemSettings(int WindowID, EditorAppObject AO)
        {
            iWindowID = WindowID;
            m_AO = AO;
            if (m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Window System Settings";
            ClientSize = new Size(420, 330);
            grdSettings.SetBounds(10, 10, 400, 275);
            grdSettings.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "Name", HeaderText = "Name", Width = 230 });
            grdSettings.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "SysValue", HeaderText = "Value", Width = 120 });
            // A row added in the grid starts with value 0 in the Value column, the second grid
            // column.
            grdSettings.DefaultValuesNeeded += (s, e) => { e.Row.Cells[1].Value = 0; };
            Controls.Add(grdSettings);
            // The returned button is not kept, so Save does not close the form.
            AddButton("Save", 250, butSave_Click);
            CancelButton = AddButton("Close", 335, (s, e) => DialogResult = DialogResult.Cancel);
            LoadSettings();
        }

        private Button AddButton(string text, int left, EventHandler click)
        {
            var button = new Button { Text = text };
            button.SetBounds(left, 295, 75, 23);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void LoadSettings()
        {
            m_dtSettings = new DataTable("WindowSystemSettings");
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand(SelectSql, conn))
            {
                cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                // The connection and command are disposed when the using block ends, so no
                // connection stays open while the dialog is shown.
                new SqlDataAdapter(cmd).Fill(m_dtSettings);
            }
            // Each row created from here on gets a new Guid ID and this window's WindowID.
            m_dtSettings.TableNewRow += (s, e) => { e.Row["ID"] = Guid.NewGuid(); e.Row["WindowID"] = iWindowID; };
            grdSettings.DataSource = m_dtSettings;
        }

        private void butSave_Click(object sender, EventArgs e)
        {
            // Without these two steps, a cell still being edited or an uncommitted new row would
            // be missing from the table when Update runs.
            grdSettings.EndEdit();
            BindingContext[m_dtSettings].EndCurrentEdit();
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand(SelectSql, conn))
            {
                cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                // Creating the builder attaches it to the adapter, which lets Update generate
                // INSERT, UPDATE and DELETE commands from SelectSql.
                SqlCommandBuilder cb = new SqlCommandBuilder(da);
                da.Update(m_dtSettings);
            }
        }
    }
}
