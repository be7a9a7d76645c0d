using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// Written from its callers (in no part): the warranties a client has (032's client form). The client record keeps
    /// warranty numbers while the server's warranty list carries Guid IDs, so the list only shows the warranties and the
    /// numbers the client was loaded with are handed back unchanged.
    /// </summary>
    public class WarrantyAssociations : UserControl
    {
        private readonly ListBox lstWarranties = new ListBox { Dock = DockStyle.Fill, DisplayMember = "Name" };
        private List<int> m_lWarrantyIDs = new List<int>();

        public WarrantyAssociations()
        {
            Controls.Add(lstWarranties);
        }

        public void Initialize(clsApplicationObject AppObject, List<int> WarrantyIDs, WarrantyList Warranties)
        {
            m_lWarrantyIDs = WarrantyIDs ?? new List<int>();
            lstWarranties.Items.Clear();
            if (Warranties != null)
            {
                foreach (Warranty warranty in Warranties)
                {
                    lstWarranties.Items.Add(warranty);
                }
            }
        }

        public List<int> AssociatedWarranties
        {
            get { return m_lWarrantyIDs; }
        }
    }
}
