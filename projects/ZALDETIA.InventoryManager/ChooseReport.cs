// Written from its caller (ZALDETIA.InventoryManager's MasterControlInventory, its Reports command).
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// The inventory reports, with the item groups and the locations to report on: View hands the
    /// chosen report, the checked groups and the checked locations to the screen.
    /// </summary>
    public class ChooseReport : Form
    {
        public delegate void OnViewReportHandler(TormeVex.ActiveReport Report, List<InventoryItemGroupLimitedInfo> Groups, List<Branch> selectedItemLocations);

        public event OnViewReportHandler ViewReport;

        private readonly ListBox lstReports = new ListBox { Dock = DockStyle.Left, Width = 200, DisplayMember = "Name" };
        private readonly CheckedListBox lstGroups = new CheckedListBox { Dock = DockStyle.Fill, DisplayMember = "Name", CheckOnClick = true };
        private readonly CheckedListBox lstLocations = new CheckedListBox { Dock = DockStyle.Right, Width = 180, DisplayMember = "BranchDisplay", CheckOnClick = true };

        public ChooseReport(BaseDataAccess dataAccess, clsApplicationObject appObject)
        {
            Text = "Inventory Reports";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(600, 360);
            lstReports.Items.AddRange(dataAccess.GetAllActiveReportsInv(null).ToArray());
            lstGroups.Items.AddRange(dataAccess.GetAllInventoryItemGroupsComboBox().Select(g => (object)new InventoryItemGroupLimitedInfo { GroupID = g.GroupID, Name = g.Name }).ToArray());
            lstLocations.Items.AddRange(dataAccess.GetAllLocation(false).ToArray());
            Button btnView = new Button { Dock = DockStyle.Bottom, Text = "View" };
            btnView.Click += (s, e) => View();
            Controls.AddRange(new Control[] { lstGroups, lstLocations, lstReports, btnView });
        }

        /// <summary>Hands the chosen report on; with no report or no group chosen nothing is shown.</summary>
        public void View()
        {
            if (lstReports.SelectedItem == null || lstGroups.CheckedItems.Count == 0)
            {
                ZALDETIABox.Show("Please choose a report and at least one group.", Text, MessageBoxButtons.OK);
                return;
            }
            if (ViewReport != null)
                ViewReport((TormeVex.ActiveReport)lstReports.SelectedItem, lstGroups.CheckedItems.Cast<InventoryItemGroupLimitedInfo>().ToList(), lstLocations.CheckedItems.Cast<Branch>().ToList());
        }
    }
}
