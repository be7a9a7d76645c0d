using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// The client search (the favorites window, the PK test harness): clients whose whole name is the
    /// text typed (a * stands for any text; the server data access's LIKE), among all the server database's clients, or, once Initialized for a
    /// user who is not the manufacturer, from that user's clients through the quote service. OK keeps
    /// the chosen one.
    /// </summary>
    public class frmSelectClient : Form
    {
        private readonly ARemoteDataAccessSQL m_oRemoteDataAccessSQL;
        private readonly bool m_bOnlyParentClients;
        private RemoteDataAccess.RemoteDataAccess m_oRemoteDataAccess;
        private Guid m_gUserID;
        private readonly TextBox txtSearch = new TextBox { Dock = DockStyle.Top };
        private readonly ListBox lstClients = new ListBox { Dock = DockStyle.Fill, DisplayMember = "ClientName" };

        /// <summary>The client chosen; null when the search was closed without one.</summary>
        public ClientSearchInformation SelectedClientNameGuid { get; private set; }

        public frmSelectClient(clsApplicationConfiguration appConfig, Icon icon, ARemoteDataAccessSQL remoteDataAccessSQL, bool onlyParentClients, bool flag2, bool flag3)
        {
            m_oRemoteDataAccessSQL = remoteDataAccessSQL;
            m_bOnlyParentClients = onlyParentClients;
            Text = appConfig.SystemNameClientSingular;
            Icon = icon;
            Button btnSearch = new Button { Text = "Search", Dock = DockStyle.Top };
            Button btnOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            btnSearch.Click += (sender, e) => Search();
            btnOK.Click += (sender, e) => SelectedClientNameGuid = lstClients.SelectedItem as ClientSearchInformation;
            lstClients.DoubleClick += (sender, e) => { SelectedClientNameGuid = lstClients.SelectedItem as ClientSearchInformation; DialogResult = DialogResult.OK; };
            Controls.Add(lstClients);
            Controls.Add(btnSearch);
            Controls.Add(txtSearch);
            Controls.Add(btnOK);
            AcceptButton = btnSearch;
        }

        /// <summary>A user who is not the manufacturer searches the user's own clients through the quote service.</summary>
        public void Initialized(bool manufacturer, Guid userID, RemoteDataAccess.RemoteDataAccess remoteDataAccess)
        {
            if (!manufacturer)
            {
                m_gUserID = userID;
                m_oRemoteDataAccess = remoteDataAccess;
            }
        }

        private void Search()
        {
            ClientSearchInformationList clients;
            if (m_oRemoteDataAccess == null)
                clients = m_oRemoteDataAccessSQL.GetClientSearchResults(new ClientSearchOptions { NameSearchString = txtSearch.Text, OnlyParentClients = m_bOnlyParentClients, IsManufacturer = true });
            else
            {
                NameGUIDList userClients = new NameGUIDList();
                m_oRemoteDataAccess.GetClientsForUser(m_gUserID, false, false, ref userClients);
                clients = new ClientSearchInformationList();
                foreach (NameGUID client in userClients)
                    if (txtSearch.Text.Length == 0 || Regex.IsMatch(client.Name ?? string.Empty, "^" + Regex.Escape(txtSearch.Text).Replace(@"\*", ".*") + "$", RegexOptions.IgnoreCase))
                        clients.Add(new ClientSearchInformation { ClientID = client.ID, ClientName = client.Name });
            }
            lstClients.DataSource = clients;
        }
    }
}
