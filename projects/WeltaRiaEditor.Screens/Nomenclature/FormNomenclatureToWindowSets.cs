/*
 * Shows every nomenclature window set, with a tick where it is mapped to the chosen version and
 * that mapping's product description. m_hMapped remembers which IDs were mapped at the last load.
 * Save compares the current ticks with it: ticked rows are sent to be added or updated with their
 * description, unticked rows that were mapped are sent to be deleted, and unticked rows that were
 * never mapped are left out. After saving, the change is logged and the grid is reloaded, which
 * refreshes m_hMapped.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex.NameValue;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The window sets dialog that the editor's FormNomenclatureEntryPoint opens for the chosen version (its list entry,
    /// "ID-name"; written from its call and the data access's members): the nomenclature window sets,
    /// those of the version ticked with their product description; the ticks and descriptions are saved through
    /// the data access and logged through the change control.
    /// </summary>
    public class FormNomenclatureToWindowSets : Form
    {
        private const string CAPTION = "Nomenclature Window Sets";
        private readonly EditorAppObject m_oAO;
        private readonly string m_sVersion;
        private readonly int m_nVersionID;
        private readonly DataGridView dgvWindowSets = new DataGridView { Name = "dgvWindowSets", Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
        /// <summary>
        /// IDs mapped to the version at the last load. Only these can end up in the delete list.
        /// </summary>
        private HashSet<int> m_hMapped = new HashSet<int>();

        public FormNomenclatureToWindowSets(EditorAppObject ao, string version)
        {
            m_oAO = ao;
            m_sVersion = version;
            // The version ID is the text before the first dash, parsed the same way as in the
            // rules dialog.
            m_nVersionID = int.Parse(version.Substring(0, version.IndexOf("-")));
            Text = CAPTION + " - " + version;
            if (m_oAO != null && m_oAO.AppIcon != null)
                Icon = m_oAO.AppIcon;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(560, 420);
            // The Mapped and ProductDescription columns are editable. WindowSet shows the list
            // entry and is read-only.
            dgvWindowSets.Columns.Add(new DataGridViewCheckBoxColumn { Name = "Mapped", HeaderText = "Mapped", FillWeight = 20 });
            dgvWindowSets.Columns.Add(new DataGridViewTextBoxColumn { Name = "WindowSet", HeaderText = "Window Set", ReadOnly = true });
            dgvWindowSets.Columns.Add(new DataGridViewTextBoxColumn { Name = "ProductDescription", HeaderText = "Product Description" });
            Panel pnlBottom = new Panel { Dock = DockStyle.Bottom, Height = 36 };
            Button btnSave = new Button { Name = "btnSave", Text = "Save", Location = new Point(392, 6), Size = new Size(75, 23) };
            Button btnClose = new Button { Name = "btnClose", Text = "Close", Location = new Point(473, 6), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };
            btnSave.Click += btnSave_Click;
            pnlBottom.Controls.Add(btnSave);
            pnlBottom.Controls.Add(btnClose);
            Controls.Add(dgvWindowSets);
            Controls.Add(pnlBottom);
            CancelButton = btnClose;
            LoadWindowSets();
        }

        private void LoadWindowSets()
        {
            dgvWindowSets.Rows.Clear();
            // Keyed by window set ID with the stored description as value. ToDictionary throws if
            // the data access returns the same ID twice.
            Dictionary<int, string> mapped = m_oAO.DataAccess.GetNomenclatureVersionsToWindowSets(m_nVersionID).ToDictionary(n => n.ID, n => n.Name);
            m_hMapped = new HashSet<int>(mapped.Keys);
            // Each entry is "WindowSetID-name".
            foreach (string windowSet in m_oAO.DataAccess.LoadAllNomenclatureWindowsets())
            {
                int windowSetID = int.Parse(windowSet.Substring(0, windowSet.IndexOf("-")));
                string description;
                // An unmapped window set leaves description null, so its description cell starts
                // empty.
                bool isMapped = mapped.TryGetValue(windowSetID, out description);
                int row = dgvWindowSets.Rows.Add(isMapped, windowSet, description);
                // The parsed ID is kept in the row's Tag so Save can read it without parsing the
                // text again.
                dgvWindowSets.Rows[row].Tag = windowSetID;
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // EndEdit commits a tick or description still being edited, so Save reads the value
            // shown.
            dgvWindowSets.EndEdit();
            List<int> delete = new List<int>();
            NameIDList addOrUpdate = new NameIDList();
            foreach (DataGridViewRow row in dgvWindowSets.Rows)
            {
                int windowSetID = (int)row.Tag;
                // Each cell starts as the bool from LoadWindowSets, so Convert.ToBoolean reads the
                // tick directly.
                if (Convert.ToBoolean(row.Cells["Mapped"].Value))
                    addOrUpdate.Add(new NameID { ID = windowSetID, Name = (string)row.Cells["ProductDescription"].Value });
                else if (m_hMapped.Contains(windowSetID))
                    delete.Add(windowSetID);
            }
            // Every ticked row is sent, changed or not, so each mapped description is written
            // again on every save.
            m_oAO.DataAccess.SaveNomenclatureVersionsToWindowSets(m_nVersionID, delete, addOrUpdate);
            m_oAO.ChangeControl.SaveNomenclatureToWindowSetsChange(m_nVersionID, m_sVersion);
            LoadWindowSets();
            MessageBox.Show(this, "Successfully saved.", CAPTION);
        }
    }
}
