// Written from its caller (formNewClient's reports menu item; its CancelForm clears the reports of
// a cancelled new client through ZALDETIA.UserManagement's data access).
using System;
using System.Windows.Forms;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;
using ZALDETIA.UserManagement;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// The reports a client may run, through ZALDETIA.UserManagement's data access on the configured server: every
    /// report (GetAllReportsList), the client's ticked (GetReportsForClientList); the client is one
    /// of the user's clients handed in, the form's own first. OK saves the ticked ones as the
    /// chosen client's (SetReportsForClient).
    /// </summary>
    public class ClientsReports : Form
    {
        private readonly UserManagementDataAccessGeneral m_oDataAccess;
        private ComboBox comboClient;
        private CheckedListBox listReports;

        public ClientsReports(clsApplicationConfiguration config, clsUser user)
        {
            m_oDataAccess = new UserManagementDataAccessGeneral(config.SQLServerConnectionString, config);
            InitializeComponent();
        }

        public void Initialize(Guid clientID, UserClientDataList clients)
        {
            comboClient.Items.Clear();
            comboClient.Items.Add(new UserClientData { ClientID = clientID, clientName = "(this client)" });
            foreach (UserClientData client in clients ?? new UserClientDataList())
            {
                if (client.ClientID == clientID)
                {
                    comboClient.Items[0] = client;
                }
                else
                {
                    comboClient.Items.Add(client);
                }
            }
            comboClient.SelectedIndex = 0;
        }

        private void comboClient_SelectedIndexChanged(object sender, EventArgs e)
        {
            Guid clientID = ((UserClientData)comboClient.SelectedItem).ClientID;
            ReportList clientReports = m_oDataAccess.GetReportsForClientList(clientID);
            listReports.Items.Clear();
            foreach (Report report in m_oDataAccess.GetAllReportsList())
            {
                listReports.Items.Add(report, clientReports.Exists(r => r.ReportID == report.ReportID));
            }
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            ReportList reports = new ReportList();
            foreach (Report report in listReports.CheckedItems)
            {
                reports.Add(report);
            }
            m_oDataAccess.SetReportsForClient(((UserClientData)comboClient.SelectedItem).ClientID, reports);
        }

        private void InitializeComponent()
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Reports", null, 420, 360, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            comboClient = DialogLayout.Row(table, "Client", new ComboBox { Name = "comboClient", DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "clientName" });
            comboClient.SelectedIndexChanged += comboClient_SelectedIndexChanged;
            listReports = DialogLayout.Row(table, "Reports", new CheckedListBox { Name = "listReports", CheckOnClick = true, DisplayMember = "Name" }, true);
        }
    }
}
