using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ValmeVo
{
    /// <summary>
    /// Picks a client of the user's (a manufacturer's are all clients) from the local database:
    /// the list narrows to the names that contain the text typed (a * stands for any text, as in
    /// the other client searches); OK (enabled while a client is
    /// selected) hands the selected clients on in ClientIDs.
    /// </summary>
    public class FormClientSearch : Form
    {
        private readonly List<NameGUID> m_oClients = new List<NameGUID>();
        private readonly TextBox txtSearch = new TextBox();
        private readonly ListBox lstClients = new ListBox();
        private readonly Button butOK = new Button();
        private readonly Button butCancel = new Button();

        public FormClientSearch(Icon icon, string header, clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            Icon = icon;
            Text = header;
            ClientSize = new Size(360, 320);
            StartPosition = FormStartPosition.CenterParent;
            txtSearch.SetBounds(10, 10, 340, 22);
            lstClients.SetBounds(10, 40, 340, 230);
            lstClients.SelectionMode = SelectionMode.MultiExtended;
            lstClients.DisplayMember = "Name";
            butOK.SetBounds(194, 282, 75, 26);
            butOK.Text = "OK";
            butOK.DialogResult = DialogResult.OK;
            butOK.Enabled = false;
            butCancel.SetBounds(275, 282, 75, 26);
            butCancel.Text = "Cancel";
            butCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = butOK;
            CancelButton = butCancel;
            Controls.AddRange(new Control[] { txtSearch, lstClients, butOK, butCancel });
            foreach (NameGUID client in appObject.LocalDataAccess.GetClientsForUser(appObject.User.UserID, appObject.User.Manufacturer, true))
                m_oClients.Add(client);
            txtSearch.TextChanged += (sender, e) => FillList();
            lstClients.SelectedIndexChanged += (sender, e) => butOK.Enabled = lstClients.SelectedItem != null;
            lstClients.DoubleClick += (sender, e) => { if (lstClients.SelectedItem != null) { DialogResult = DialogResult.OK; } };
            FillList();
        }

        /// <summary>The clients selected when OK was pressed, in list order.</summary>
        public List<Guid> ClientIDs
        {
            get
            {
                List<Guid> ids = new List<Guid>();
                foreach (NameGUID client in lstClients.SelectedItems)
                    ids.Add(client.ID);
                return ids;
            }
        }

        private void FillList()
        {
            lstClients.BeginUpdate();
            lstClients.Items.Clear();
            foreach (NameGUID client in m_oClients)
            {
                if (Regex.IsMatch(client.Name, Regex.Escape(txtSearch.Text).Replace(@"\*", ".*"), RegexOptions.IgnoreCase))
                    lstClients.Items.Add(client);
            }
            lstClients.EndUpdate();
            // The list filled again has no client selected (Mono's clear raises no selection change).
            butOK.Enabled = lstClients.SelectedItem != null;
        }
    }
}
