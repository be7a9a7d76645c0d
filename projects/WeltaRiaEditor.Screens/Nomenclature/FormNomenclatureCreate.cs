/*
 * Shows a fixed-size dialog for creating a nomenclature. The user enters a backend name and a
 * display name, picks a role that no nomenclature holds yet, and may pick a product tree root; the
 * data access then creates it. The constructor lays out label and control pairs in rows 30 pixels
 * apart and fills both combo boxes. GetAllowedRoles is static and takes the app object, so it
 * needs no form instance. The Save click checks the input and rejects a backend name whose loaded
 * nomenclature has a nonzero ID. After a save that yields an ID, it logs the creation to change
 * control and closes with OK.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The create nomenclature dialog that the editor's FormNomenclatureEntryPoint opens (written from its
    /// calls and the data access's nomenclature members): a backend and display name, a role among the allowed
    /// ones and the product tree node the nomenclature starts at, saved through the data access and logged
    /// through the change control.
    /// </summary>
    public class FormNomenclatureCreate : Form
    {
        private const string CAPTION = "Create Nomenclature";
        private readonly EditorAppObject m_oAO;
        private readonly TextBox txtBackendName = new TextBox();
        private readonly TextBox txtDisplayName = new TextBox();
        private readonly ComboBox cboRole = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox cboRootNode = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };

        public FormNomenclatureCreate(EditorAppObject ao)
        {
            m_oAO = ao;
            Text = CAPTION;
            if (m_oAO != null && m_oAO.AppIcon != null)
                Icon = m_oAO.AppIcon;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(380, 170);
            int y = 12;
            foreach (var field in new KeyValuePair<string, Control>[]
            {
                new KeyValuePair<string, Control>("Backend Name", txtBackendName),
                new KeyValuePair<string, Control>("Display Name", txtDisplayName),
                new KeyValuePair<string, Control>("Role", cboRole),
                new KeyValuePair<string, Control>("Product Tree Root", cboRootNode),
            })
            {
                Controls.Add(new Label { Text = field.Key, Location = new Point(12, y + 3), Size = new Size(110, 20) });
                // Control names come from the label text with spaces removed, so "Backend Name"
                // gives "BackendName".
                field.Value.Name = field.Key.Replace(" ", string.Empty);
                field.Value.Location = new Point(128, y);
                field.Value.Width = 240;
                Controls.Add(field.Value);
                // Four rows starting at y=12 leave y at 132, which puts the buttons at 138 inside
                // the 170-high client area.
                y += 30;
            }
            // Save has no DialogResult, so the dialog stays open whenever btnSave_Click rejects
            // the input. It closes only when the handler sets OK.
            Button btnSave = new Button { Name = "btnSave", Text = "Save", Location = new Point(212, y + 6), Size = new Size(75, 23) };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", Location = new Point(293, y + 6), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };
            btnSave.Click += btnSave_Click;
            Controls.Add(btnSave);
            Controls.Add(btnCancel);
            AcceptButton = btnSave;
            CancelButton = btnCancel;

            // The items are the enum values themselves and Format changes only the text shown, so
            // SelectedItem casts straight back to NomenclatureRoles on save.
            cboRole.Format += (s, e) => e.Value = EnumUIStaticLibrary.GetLocalizedName((NomenclatureRoles)e.ListItem, Strings.ResourceManager);
            foreach (NomenclatureRoles role in GetAllowedRoles(m_oAO))
                cboRole.Items.Add(role);
            // When every role is already taken the list stays empty, no item is selected, and Save
            // refuses for lack of a role.
            if (cboRole.Items.Count > 0)
                cboRole.SelectedIndex = 0;

            // No root is a choice of its own: the nomenclature then covers no tree.
            cboRootNode.Format += (s, e) => e.Value = e.ListItem is ProductTreeNode node ? node.Name : "(none)";
            // This empty entry at index 0 is the default. On save it is not a ProductTreeNode, so
            // RootNodeID becomes 0.
            cboRootNode.Items.Add(string.Empty);
            foreach (ProductTreeNode node in ProductTreeNodeList.BuildTreeFromFlatList(m_oAO.DataAccess.GetAllTreeNodes()))
                cboRootNode.Items.Add(node);
            cboRootNode.SelectedIndex = 0;
        }

        /// <summary>
        /// The roles a new nomenclature may take: each role but None that no nomenclature holds yet.
        /// </summary>
        public static IEnumerable<NomenclatureRoles> GetAllowedRoles(EditorAppObject ao)
        {
            // Holds the roles of all existing nomenclatures, duplicates included; Contains tests
            // each enum value against this list.
            List<NomenclatureRoles> used = ao.DataAccess.LoadAllNomenclatures().Select(n => n.Role).ToList();
            return Enum.GetValues(typeof(NomenclatureRoles)).Cast<NomenclatureRoles>().Where(r => r != NomenclatureRoles.None && !used.Contains(r));
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // The names are trimmed, so a name made only of spaces counts as empty.
            string backendName = txtBackendName.Text.Trim();
            string displayName = txtDisplayName.Text.Trim();
            if (backendName.Length == 0 || displayName.Length == 0 || cboRole.SelectedItem == null)
            {
                MessageBox.Show(this, "Enter a backend name and a display name, and choose a role.", CAPTION);
                return;
            }
            Nomenclature existing = m_oAO.DataAccess.LoadNomenclature(backendName);
            // A non-null result with ID 0 is treated as no match, so creation goes ahead.
            if (existing != null && existing.ID != 0)
            {
                MessageBox.Show(this, "A nomenclature with the backend name '" + backendName + "' already exists.", CAPTION);
                return;
            }
            Nomenclature nomenclature = new Nomenclature
            {
                BackendName = backendName,
                DisplayName = displayName,
                Role = (NomenclatureRoles)cboRole.SelectedItem,
                RootNodeID = cboRootNode.SelectedItem is ProductTreeNode root ? root.ID : 0,
            };
            m_oAO.DataAccess.SaveNomenclature(nomenclature);
            // The save sets the new ID; 0 means it failed.
            if (nomenclature.ID == 0)
            {
                MessageBox.Show(this, "Error creating the nomenclature.  The save failed.", CAPTION);
                return;
            }
            // Change control is logged only after the save produced an ID, and uses the trimmed
            // display name.
            m_oAO.ChangeControl.SaveNomenclatureCreate(nomenclature.ID, nomenclature.DisplayName);
            // Setting DialogResult closes the modal dialog and reports OK to the caller.
            DialogResult = DialogResult.OK;
        }
    }
}
