/*
 * Lists every warranty it is handed in a checked list box labelled by Name, and checks those whose
 * WarrantyID the client already has. The checked warranties are read back as IDs. Before
 * Initialize runs, AssociatedWarranties returns an empty list.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// Written from its callers: the warranties a client has, checked in the list of all warranties (the administrative UI's
    /// client form), by their numbers.
    /// </summary>
    public class WarrantyAssociations : UserControl
    {
        private readonly CheckedListBox clbWarranties = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true, DisplayMember = "Name" };

        public WarrantyAssociations()
        {
            Controls.Add(clbWarranties);
        }

        public void Initialize(clsApplicationObject AppObject, List<int> WarrantyIDs, WarrantyList Warranties)
        {
            // Clearing first lets Initialize run again without listing the warranties twice.
            clbWarranties.Items.Clear();
            if (Warranties != null)
            {
                foreach (Warranty warranty in Warranties)
                {
                    // Unlike the brand control, a null ID list checks nothing, so a new client
                    // starts with no warranties.
                    clbWarranties.Items.Add(warranty, WarrantyIDs != null && WarrantyIDs.Contains(warranty.WarrantyID));
                }
            }
        }

        public List<int> AssociatedWarranties
        {
            get
            {
                List<int> ids = new List<int>();
                foreach (Warranty warranty in clbWarranties.CheckedItems)
                {
                    ids.Add(warranty.WarrantyID);
                }
                return ids;
            }
        }
    }
}
