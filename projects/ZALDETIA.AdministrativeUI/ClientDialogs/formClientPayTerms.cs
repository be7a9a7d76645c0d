// Written from its callers (formNewClient's pay terms button; its CancelForm clears what a
// cancelled new client was given).
using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// The pay terms linked to the client: every pay term (GetPayTerms(null)), those linked to the
    /// client ticked (GetPayTerms(client)'s IsClientAssociated); OK saves the ticked ones as the
    /// client's (SaveClientToPayTerms).
    /// </summary>
    public class formClientPayTerms : Form
    {
        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly Guid m_gClientID;
        private CheckedListBox listPayTerms;

        public formClientPayTerms(ARemoteDataAccessSQL rda, Guid clientID, Icon icon)
        {
            m_RDA = rda;
            m_gClientID = clientID;
            InitializeComponent(icon);
            PayTermsList linked = m_RDA.GetPayTerms(clientID);
            foreach (PayTerms payTerms in m_RDA.GetPayTerms(null))
            {
                listPayTerms.Items.Add(new NameGUID { ID = payTerms.PayTermsID, Name = payTerms.PayTermsCode + " - " + payTerms.Terms },
                    linked.Exists(term => term.PayTermsID == payTerms.PayTermsID && term.IsClientAssociated));
            }
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            NameGUIDList payTerms = new NameGUIDList();
            foreach (NameGUID payTerm in listPayTerms.CheckedItems)
            {
                payTerms.Add(payTerm);
            }
            m_RDA.SaveClientToPayTerms(m_gClientID, payTerms);
        }

        private void InitializeComponent(Icon icon)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Pay Terms", icon, 400, 320, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            listPayTerms = DialogLayout.Row(table, "Pay terms", new CheckedListBox { Name = "listPayTerms", CheckOnClick = true }, true);
        }
    }
}
