// Written from its caller (SetupItemMaster, the "Inventory Dashboard" tab).
using System.Diagnostics;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// The web dashboard at the configured virtual path (SchedulerConfiguration.DashboardVirtualPath): the
    /// named page with its options, opened in the browser from a link.
    /// </summary>
    public class Dashboard : UserControl
    {
        private readonly LinkLabel lnkDashboard = new LinkLabel();

        public Dashboard()
        {
            lnkDashboard.Dock = DockStyle.Top;
            lnkDashboard.LinkClicked += (s, e) => Process.Start(lnkDashboard.Text);
            Controls.Add(lnkDashboard);
        }

        public void Initialize(clsApplicationObject appObject, string virtualPath, string dashboardName, string options)
        {
            lnkDashboard.Text = (virtualPath ?? string.Empty).TrimEnd('/') + "/" + dashboardName + "?" + options;
        }
    }
}
