// Written from its caller (formNewClient.LaunchEditForm; FormClientGroupingManagement opens it the
// same way).
using System;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Edits a client grouping through the application object's data access: its name, type,
    /// integration IDs and whether vendor exports leave it out, read by GetClientGrouping (an ID
    /// the server doesn't hold is a new grouping). OK refuses a name another grouping of that type
    /// has (DoesClientGroupingNameExist), else saves (UpdateClientGroupValues, or
    /// AddCustomGroupToClientGroupings for a new one). The client form passes false, four nulls
    /// and false for the other arguments; no caller shows what they choose, so they choose nothing
    /// here.
    /// </summary>
    public class FormEditClientGrouping : Form
    {
        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly ClientGroupingForAdmin m_oGrouping;
        private readonly bool m_bNew;
        private TextBox textName, textType, textIntegrationID, textIntegrationID2;
        private CheckBox chkExcludeFromVendorExport;

        public FormEditClientGrouping(clsApplicationObject appObject, Guid groupID, CtrlClientGroupingManagement.FormActions action,
            bool firstOption, object firstValue, object secondValue, object thirdValue, object fourthValue, bool secondOption, AProgrammingPoints programmingPoints)
        {
            m_RDA = appObject.RemoteDataAccessSQL;
            InitializeComponent();
            m_oGrouping = m_RDA.GetClientGrouping(groupID, false, false);
            m_bNew = m_oGrouping == null;
            m_oGrouping = m_oGrouping ?? new ClientGroupingForAdmin { ClientGroupingID = groupID };
            textName.Text = m_oGrouping.GroupBackendName;
            textType.Text = m_oGrouping.GroupType;
            textIntegrationID.Text = m_oGrouping.IntegrationID;
            textIntegrationID2.Text = m_oGrouping.IntegrationID2;
            chkExcludeFromVendorExport.Checked = m_oGrouping.ExcludeFromVendorExport;
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            string name = textName.Text.Trim();
            if (name.Length == 0 || m_RDA.DoesClientGroupingNameExist(name, textType.Text, m_oGrouping.ClientGroupingID))
            {
                MessageBox.Show(this, name.Length == 0 ? "Please enter the grouping's name." : "Another grouping of this type has that name.", Text);
                return;
            }
            if (m_bNew)
            {
                m_RDA.AddCustomGroupToClientGroupings(m_oGrouping.ClientGroupingID, name, textType.Text, chkExcludeFromVendorExport.Checked,
                    m_oGrouping.GroupHierarchyID, textIntegrationID.Text, textIntegrationID2.Text);
            }
            else
            {
                m_RDA.UpdateClientGroupValues(m_oGrouping.ClientGroupingID, name, textType.Text, chkExcludeFromVendorExport.Checked,
                    m_oGrouping.GroupHierarchyID, textIntegrationID.Text, textIntegrationID2.Text);
            }
            DialogResult = DialogResult.OK;
        }

        private void InitializeComponent()
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.None);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Grouping", null, 380, 200, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            AcceptButton = butOK;
            textName = DialogLayout.Text(table, "textName", "Name", null);
            textType = DialogLayout.Text(table, "textType", "Type", null);
            textIntegrationID = DialogLayout.Text(table, "textIntegrationID", "Integration ID", null);
            textIntegrationID2 = DialogLayout.Text(table, "textIntegrationID2", "Integration ID 2", null);
            chkExcludeFromVendorExport = DialogLayout.Row(table, "", new CheckBox { Name = "chkExcludeFromVendorExport", Text = "Exclude from vendor export", AutoSize = true });
        }
    }
}
