/*
 * Lists every grille pattern record from the data access and shows the selected one in a property
 * grid, which edits the record object in place. Add appends an unsaved record and selects it. Save
 * hands the selected record to AddEditGrillePatternRecord, and Delete hands its GPI to
 * DeleteGrillePatternAndRelations. Save and Delete both rebuild the list from the data access
 * afterwards.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The grille patterns, which FormMain's Grille Patterns item and the editor's window to grille
    /// pattern screen open: the data access's grille pattern records listed, the selected one's
    /// fields edited and saved (`AddEditGrillePatternRecord`; a new one has GPI -1) and deleted
    /// with its relations (`DeleteGrillePatternAndRelations`). Written from its callers.
    /// </summary>
    public class GrillePatterns : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly ListBox lstGrillePatterns = new ListBox();
        private readonly PropertyGrid pgGrillePattern = new PropertyGrid { ToolbarVisible = false, HelpVisible = false };

        public GrillePatterns(EditorAppObject AO)
        {
            m_AO = AO;
            if (m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Grille Patterns";
            ClientSize = new Size(620, 400);
            lstGrillePatterns.SetBounds(10, 10, 250, 345);
            // The grid edits the selected record object itself; changes stay in memory until Save.
            lstGrillePatterns.SelectedIndexChanged += (s, e) => pgGrillePattern.SelectedObject = lstGrillePatterns.SelectedItem;
            pgGrillePattern.SetBounds(270, 10, 340, 345);
            Controls.AddRange(new Control[] { lstGrillePatterns, pgGrillePattern });
            AddButton("Add", 10, butAdd_Click);
            AddButton("Delete", 95, butDelete_Click);
            AddButton("Save", 450, butSave_Click);
            CancelButton = AddButton("Close", 535, (s, e) => DialogResult = DialogResult.OK);
            LoadGrillePatterns();
        }

        private Button AddButton(string text, int left, EventHandler click)
        {
            var button = new Button { Text = text };
            button.SetBounds(left, 365, 75, 23);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void LoadGrillePatterns()
        {
            lstGrillePatterns.Items.Clear();
            foreach (GrillePatternRecord record in m_AO.DataAccess.GetAllGrillePatternsRecords())
                lstGrillePatterns.Items.Add(record);
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            // Items.Add returns the new index, and selecting it raises SelectedIndexChanged, so
            // the grid shows the new record at once.
            lstGrillePatterns.SelectedIndex = lstGrillePatterns.Items.Add(new GrillePatternRecord { DisplayName = "New Grille Pattern" });
        }

        private void butSave_Click(object sender, EventArgs e)
        {
            if (lstGrillePatterns.SelectedItem is GrillePatternRecord record)
            {
                m_AO.DataAccess.AddEditGrillePatternRecord(record);
                // The reload replaces the list with fresh records, so the selection and any added
                // but unsaved records are dropped.
                LoadGrillePatterns();
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            // A record whose GPI is -1 is not deleted. The reload below runs either way and
            // rebuilds the list from the data access alone.
            if (lstGrillePatterns.SelectedItem is GrillePatternRecord record && record.GPI != -1)
                m_AO.DataAccess.DeleteGrillePatternAndRelations(record.GPI);
            LoadGrillePatterns();
        }
    }
}
