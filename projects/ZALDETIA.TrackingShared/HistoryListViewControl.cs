using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's assembly view and ZALDETIA.TrackingShared's ScheduleAssemblyControl host it):
    /// the list of an assembly sequence's scans, a row each, every other row in the alternate colour.</summary>
    public class HistoryListViewControl : UserControl
    {
        private readonly ListView lvHistory;
        private Color m_oAlternateRowColor;

        public HistoryListViewControl()
        {
            lvHistory = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, Name = "lvHistory" };
            lvHistory.Columns.Add("Scan Time", 130);
            lvHistory.Columns.Add("Status", 90);
            lvHistory.Columns.Add("User", 90);
            lvHistory.Columns.Add("Location", 110);
            Controls.Add(lvHistory);
        }

        public void Initialize(Color AlternateRowColor)
        {
            m_oAlternateRowColor = AlternateRowColor;
        }

        /// <summary>Shows the history; none (null) leaves the list empty.</summary>
        public void PopulateListView(List<TrackingHistory> History)
        {
            lvHistory.Items.Clear();
            if (History == null)
                return;
            foreach (TrackingHistory entry in History)
            {
                ListViewItem item = new ListViewItem(new[] { entry.ScanTime.ToString(), entry.Status.ToString(), entry.UserName, entry.Location });
                if (lvHistory.Items.Count % 2 == 1)
                    item.BackColor = m_oAlternateRowColor;
                lvHistory.Items.Add(item);
            }
        }
    }
}
