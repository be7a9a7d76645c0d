// Written from its caller (formNewClient's manage groupings button).
using System;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// The client groupings (GetAllClientGroupings, the deleted ones left out): a new or a chosen
    /// one is edited in FormEditClientGrouping, a chosen one deleted (DeleteCustomClientGroup).
    /// </summary>
    public class FormClientGroupingManagement : Form
    {
        private readonly clsApplicationObject m_oAppObject;
        private readonly AProgrammingPoints m_oProgrammingPoints;
        /// <summary>
        /// Each row's Tag holds the grouping's ID, which Edit and Delete cast back to a Guid.
        /// </summary>
        private ListView listGroupings;

        public FormClientGroupingManagement(clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            m_oAppObject = appObject;
            m_oProgrammingPoints = programmingPoints;
            InitializeComponent();
            LoadGroupings();
        }

        /// <summary>
        /// The list is rebuilt from the server each time, so after an edit or delete it shows what
        /// the server now holds; groupings flagged deleted are skipped.
        /// </summary>
        private void LoadGroupings()
        {
            listGroupings.Items.Clear();
            foreach (ClientGroupingForAdmin grouping in m_oAppObject.RemoteDataAccessSQL.GetAllClientGroupings())
            {
                if (!grouping.Deleted)
                {
                    ListViewItem item = new ListViewItem(grouping.GroupBackendName);
                    item.SubItems.Add(grouping.GroupType);
                    item.SubItems.Add(grouping.IntegrationID);
                    item.Tag = grouping.ClientGroupingID;
                    listGroupings.Items.Add(item);
                }
            }
        }

        /// <summary>
        /// The list is reloaded only when the grouping form returns OK, which it sets after a save;
        /// Cancel leaves the list as it was.
        /// </summary>
        private void EditGrouping(Guid groupID)
        {
            using (FormEditClientGrouping f = new FormEditClientGrouping(m_oAppObject, groupID, CtrlClientGroupingManagement.FormActions.Edit,
                false, null, null, null, null, false, m_oProgrammingPoints))
            {
                f.Icon = Icon;
                if (f.ShowDialog(this) == DialogResult.OK)
                {
                    LoadGroupings();
                }
            }
        }

        private void butNew_Click(object sender, EventArgs e)
        {
            // A fresh ID the server doesn't hold makes FormEditClientGrouping treat it as a new
            // grouping.
            EditGrouping(Guid.NewGuid());
        }

        /// <summary>
        /// This also handles a double-click on the list, and nothing happens unless exactly one row
        /// is chosen.
        /// </summary>
        private void butEdit_Click(object sender, EventArgs e)
        {
            if (listGroupings.SelectedItems.Count == 1)
            {
                EditGrouping((Guid)listGroupings.SelectedItems[0].Tag);
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            // The grouping is deleted by its ID only with one chosen row and a Yes, after which
            // the list is reloaded.
            if (listGroupings.SelectedItems.Count == 1 && MessageBox.Show(this, "Delete this grouping?", Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                m_oAppObject.RemoteDataAccessSQL.DeleteCustomClientGroup((Guid)listGroupings.SelectedItems[0].Tag);
                LoadGroupings();
            }
        }

        /// <summary>
        /// MultiSelect is off, so the one-row checks above hold whenever a row is chosen.
        /// </summary>
        private void InitializeComponent()
        {
            Button butNew = DialogLayout.Button("butNew", "New", DialogResult.None);
            Button butEdit = DialogLayout.Button("butEdit", "Edit", DialogResult.None);
            Button butDelete = DialogLayout.Button("butDelete", "Delete", DialogResult.None);
            butNew.Click += butNew_Click;
            butEdit.Click += butEdit_Click;
            butDelete.Click += butDelete_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Groupings", null, 520, 380,
                butNew, butEdit, butDelete, DialogLayout.Button("butClose", "Close", DialogResult.Cancel));
            listGroupings = DialogLayout.Row(table, "Groupings", new ListView { Name = "listGroupings", View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false }, true);
            listGroupings.Columns.Add("Name", 200);
            listGroupings.Columns.Add("Type", 120);
            listGroupings.Columns.Add("Integration ID", 120);
            listGroupings.DoubleClick += butEdit_Click;
        }
    }
}
