using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.WebCommon;
using ZALDETIA.User;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Written from its callers: the client's relationships tab on the client form: whether it is a two
    /// step client and its parent among the user's clients (none: no parent). The form checks the parent itself.
    /// </summary>
    public class ClientRelationships : UserControl
    {
        private readonly CheckBox chkTwoStep = new CheckBox { Text = "Two step", Location = new Point(8, 8), AutoSize = true };
        private readonly ComboBox cboParent = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(100, 36), Width = 250, DisplayMember = "clientName" };

        public ClientRelationships()
        {
            Controls.Add(chkTwoStep);
            Controls.Add(new Label { Text = "Parent:", Location = new Point(8, 39), AutoSize = true });
            Controls.Add(cboParent);
        }

        public void Initialize(UserClientDataList Clients, clsUser User)
        {
            cboParent.Items.Clear();
            cboParent.Items.Add(string.Empty);
            if (Clients != null)
            {
                foreach (UserClientData client in Clients)
                    cboParent.Items.Add(client);
            }
            cboParent.SelectedIndex = 0;
        }

        public bool TwoStep
        {
            get { return chkTwoStep.Checked; }
            set { chkTwoStep.Checked = value; }
        }

        public Guid ParentID
        {
            get { return cboParent.SelectedItem is UserClientData ? ((UserClientData)cboParent.SelectedItem).ClientID : Guid.Empty; }
            set
            {
                cboParent.SelectedIndex = 0;
                foreach (object item in cboParent.Items)
                {
                    if (item is UserClientData && ((UserClientData)item).ClientID == value)
                        cboParent.SelectedItem = item;
                }
            }
        }

        /// <summary>Nothing of its own to check: the form checks the parent chosen.</summary>
        public bool ValidateData(out string Error)
        {
            Error = string.Empty;
            return true;
        }
    }
}
