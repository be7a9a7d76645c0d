// Written from its callers (formNewClient's sales people button; its CancelForm clears what a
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
    /// The sales people linked to the client: every sales rep (GetSalesPeople(null)), those linked
    /// to the client ticked (GetSalesPeople(client)); a client with none starts with the active
    /// sales rep (by code) ticked. OK saves the ticked ones as the client's (SaveClientToSalesRep).
    /// </summary>
    public class formClientSalesRep : Form
    {
        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly Guid m_gClientID;
        private CheckedListBox listSalesReps;

        public formClientSalesRep(ARemoteDataAccessSQL rda, Guid clientID, Icon icon, string activeSalesRepCode)
        {
            m_RDA = rda;
            m_gClientID = clientID;
            InitializeComponent(icon);
            SalesRepList linked = m_RDA.GetSalesPeople(clientID);
            foreach (SalesRep rep in m_RDA.GetSalesPeople(null))
            {
                bool isLinked = linked.Count == 0 ? !string.IsNullOrEmpty(activeSalesRepCode) && rep.SalesRepCode == activeSalesRepCode
                    : linked.Exists(linkedRep => linkedRep.SalesRepID == rep.SalesRepID);
                listSalesReps.Items.Add(new NameGUID { ID = rep.SalesRepID, Name = rep.RepName }, isLinked);
            }
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            NameGUIDList reps = new NameGUIDList();
            foreach (NameGUID rep in listSalesReps.CheckedItems)
            {
                reps.Add(rep);
            }
            m_RDA.SaveClientToSalesRep(m_gClientID, reps);
        }

        private void InitializeComponent(Icon icon)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Sales People", icon, 400, 320, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            listSalesReps = DialogLayout.Row(table, "Sales people", new CheckedListBox { Name = "listSalesReps", CheckOnClick = true }, true);
        }
    }
}
