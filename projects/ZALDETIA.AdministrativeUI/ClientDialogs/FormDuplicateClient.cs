// Written from its caller (formNewClient.SaveClient, which reads the result and JumpToClientID).
using System;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Lists the clients that match the one being saved. Its results, as SaveClient reads them:
    /// OK opens the chosen existing client (JumpToClientID; only with one chosen), Ignore saves
    /// anyway, Retry goes back to edit the client, Abort closes the client form unsaved.
    /// </summary>
    public class FormDuplicateClient : Form
    {
        private ListView listDuplicates;
        private Button butOpen;

        public FormDuplicateClient()
        {
            InitializeComponent();
        }

        public Guid JumpToClientID { get; private set; }

        public void Initialize(DuplicateClientList duplicates)
        {
            listDuplicates.Items.Clear();
            foreach (DuplicateClient duplicate in duplicates)
            {
                ListViewItem item = new ListViewItem(duplicate.ClientName);
                item.SubItems.Add(duplicate.IntegrationID);
                item.SubItems.Add(duplicate.Match);
                item.Tag = duplicate;
                listDuplicates.Items.Add(item);
            }
            listDuplicates_SelectedIndexChanged(this, EventArgs.Empty);
        }

        private void listDuplicates_SelectedIndexChanged(object sender, EventArgs e)
        {
            butOpen.Enabled = listDuplicates.SelectedItems.Count == 1;
        }

        private void butOpen_Click(object sender, EventArgs e)
        {
            if (listDuplicates.SelectedItems.Count == 1)
            {
                JumpToClientID = ((DuplicateClient)listDuplicates.SelectedItems[0].Tag).ClientID;
                DialogResult = DialogResult.OK;
            }
        }

        private void InitializeComponent()
        {
            butOpen = DialogLayout.Button("butOpen", "Open Selected Client", DialogResult.None);
            butOpen.Click += butOpen_Click;
            Button butRetry = DialogLayout.Button("butRetry", "Edit Client", DialogResult.Retry);
            TableLayoutPanel table = DialogLayout.Begin(this, "Possible Duplicate Clients", null, 560, 300, butOpen,
                DialogLayout.Button("butIgnore", "Save Anyway", DialogResult.Ignore),
                butRetry,
                DialogLayout.Button("butAbort", "Close Without Saving", DialogResult.Abort));
            CancelButton = butRetry;
            listDuplicates = DialogLayout.Row(table, "Matching clients", new ListView { Name = "listDuplicates", View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false }, true);
            listDuplicates.Columns.Add("Client", 220);
            listDuplicates.Columns.Add("Integration ID", 120);
            listDuplicates.Columns.Add("Match", 160);
            listDuplicates.SelectedIndexChanged += listDuplicates_SelectedIndexChanged;
            listDuplicates.DoubleClick += butOpen_Click;
        }
    }
}
