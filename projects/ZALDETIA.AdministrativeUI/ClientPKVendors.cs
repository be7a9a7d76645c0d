using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Written from its callers: the client's links to the PK vendors' own clients (the client form's PK
    /// vendors tab): loaded from and saved to the server database as the client's ClientToPKVendorClientDataList.
    /// Without Initialize (the tab not shown) it saves nothing.
    /// </summary>
    public class ClientPKVendors : UserControl
    {
        private readonly ListView lvVendors = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
        private ARemoteDataAccessSQL m_oRDA;
        private ClientToPKVendorClientDataList m_lData;
        private Guid m_gClientID;

        public ClientPKVendors()
        {
            lvVendors.Columns.Add("PK vendor", 100);
            lvVendors.Columns.Add("Vendor's client", 250);
            Controls.Add(lvVendors);
        }

        public void Initialize(clsApplicationConfiguration Config, ARemoteDataAccessSQL RDA, Icon icon)
        {
            m_oRDA = RDA;
        }

        public void LoadClientData(Guid ClientID)
        {
            m_gClientID = ClientID;
            RefreshClientData();
        }

        public void RefreshClientData()
        {
            if (m_oRDA == null)
                return;
            m_lData = m_oRDA.GetClientToPKVendorClientData(m_gClientID) ?? new ClientToPKVendorClientDataList(m_gClientID);
            m_lData.ClientID = m_gClientID;
            lvVendors.Items.Clear();
            foreach (ClientToPKVendorClientData data in m_lData)
            {
                lvVendors.Items.Add(new ListViewItem(new[] { data.PKVendorID.ToString(), data.PKVendorClientName }));
            }
        }

        public void SavePKVendors()
        {
            if (m_oRDA != null && m_lData != null)
                m_oRDA.SaveClientToPKVendorClientDataList(m_lData);
        }
    }
}
