// Written from its caller (SetupItemMaster, the "Weekly Usage" tab).
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// The weekly usage tab. Its caller sets only the configuration and the data access: no given file
    /// shows what it lists, so the tab is empty (README, inventory paragraph).
    /// </summary>
    public class CtrlWeeklyUsage : UserControl
    {
        private readonly SchedulerConfiguration m_oSchedulerConfig;

        public CtrlWeeklyUsage(SchedulerConfiguration schedulerConfig)
        {
            m_oSchedulerConfig = schedulerConfig;
        }

        public BaseDataAccess DataAccess { get; set; }
    }
}
