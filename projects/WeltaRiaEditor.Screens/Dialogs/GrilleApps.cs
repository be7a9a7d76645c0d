using System;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The grille apps (grille types), which FormMain's Grille Apps item and the editor's window to grille
    /// app screen open: the data access's grille app records listed, the selected one's fields
    /// edited and saved (`AddEditGrilleApp`; a new one has GAI -1), deleted (`DeleteGrilleApp`),
    /// and its questions opened in the editor's `GrilleAppToQuestions`. Written from its callers.
    /// </summary>
    public class GrilleApps : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly ListBox lstGrilleApps = new ListBox();
        private readonly PropertyGrid pgGrilleApp = new PropertyGrid { ToolbarVisible = false, HelpVisible = false };

        public GrilleApps(EditorAppObject AO)
        {
            m_AO = AO;
            if (m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Grille Apps";
            ClientSize = new Size(620, 400);
            lstGrilleApps.SetBounds(10, 10, 250, 345);
            lstGrilleApps.SelectedIndexChanged += (s, e) => pgGrilleApp.SelectedObject = lstGrilleApps.SelectedItem;
            pgGrilleApp.SetBounds(270, 10, 340, 345);
            Controls.AddRange(new Control[] { lstGrilleApps, pgGrilleApp });
            AddButton("Add", 10, butAdd_Click);
            AddButton("Delete", 95, butDelete_Click);
            AddButton("Questions", 180, butQuestions_Click);
            AddButton("Save", 450, butSave_Click);
            CancelButton = AddButton("Close", 535, (s, e) => DialogResult = DialogResult.OK);
            LoadGrilleApps();
        }

        private Button AddButton(string text, int left, EventHandler click)
        {
            var button = new Button { Text = text };
            button.SetBounds(left, 365, 75, 23);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void LoadGrilleApps()
        {
            lstGrilleApps.Items.Clear();
            foreach (GrilleAppRecord record in m_AO.DataAccess.GetAllGrilleAppsRecords())
                lstGrilleApps.Items.Add(record);
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            lstGrilleApps.SelectedIndex = lstGrilleApps.Items.Add(new GrilleAppRecord { DisplayName = "New Grille App" });
        }

        private void butSave_Click(object sender, EventArgs e)
        {
            if (lstGrilleApps.SelectedItem is GrilleAppRecord record)
            {
                m_AO.DataAccess.AddEditGrilleApp(record);
                LoadGrilleApps();
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            if (lstGrilleApps.SelectedItem is GrilleAppRecord record && record.GAI != -1)
                m_AO.DataAccess.DeleteGrilleApp(record.GAI);
            LoadGrilleApps();
        }

        private void butQuestions_Click(object sender, EventArgs e)
        {
            if (lstGrilleApps.SelectedItem is GrilleAppRecord record && record.GAI != -1)
                using (var dlg = new GrilleAppToQuestions(record.GAI, m_AO))
                    dlg.ShowDialog(this);
        }
    }
}
