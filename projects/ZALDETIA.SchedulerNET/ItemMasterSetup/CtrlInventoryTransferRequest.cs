// Written from its caller (MasterControlInventory, its Transfer Request tab).
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// The open inventory transfer requests (the stored procedure's rows as they come).
    /// </summary>
    public class CtrlInventoryTransferRequest : UserControl
    {
        private readonly DataGridView dgvRequests = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };

        public CtrlInventoryTransferRequest()
        {
            Controls.Add(dgvRequests);
        }

        public void Initialize(BaseDataAccess dataAccess, clsApplicationObject appObject)
        {
            dgvRequests.DataSource = dataAccess.GetOpenInventoryTransferRequests();
        }
    }
}
