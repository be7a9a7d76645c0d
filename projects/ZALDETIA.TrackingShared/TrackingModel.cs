using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.TrackingShared
{
    /// <summary>An assembly of a work order as tracking shows it; an assembly can sit in a parent assembly.</summary>
    public class Assembly
    {
        public int AssemblyID { get; set; }
        public int ParentAssemblyID { get; set; }
        public string AssemblyName { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
    }

    /// <summary>One assembly sequence (an assembly instance) of a work order as tracking shows it.</summary>
    public class AssemblySequence
    {
        public int AssemblySequenceID { get; set; }
        public int SequenceNumber { get; set; }
        public int WorkOrderID { get; set; }
        public string WorkOrderNumber { get; set; } = string.Empty;
        public Guid LineItemID { get; set; }
        public string Location { get; set; } = string.Empty;
        public string SubLocation { get; set; } = string.Empty;
        public bool Rush { get; set; }
        public bool Rework { get; set; }
        public bool Reject { get; set; }
        public Assembly Assembly { get; set; } = new Assembly();
    }

    /// <summary>A master schedule as tracking names it.</summary>
    public class MasterScheduleInfo
    {
        public int MasterScheduleID { get; set; }
        public string MasterScheduleName { get; set; } = string.Empty;
    }

    /// <summary>An assembly sequence's place on a schedule, with its status there.</summary>
    public class AssemblySequenceSchedule
    {
        public AssemblySequence AssemblySequence { get; set; } = new AssemblySequence();
        public MasterScheduleInfo Schedule { get; set; } = new MasterScheduleInfo();
        public TormeVex.Scheduling.AssemblyStatus Status { get; set; }
    }

    /// <summary>The list of an item's history entries (status changes and scans), with alternate row colours.</summary>
    public class HistoryListViewControl : UserControl
    {
        private readonly ListView listHistory = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };

        public HistoryListViewControl()
        {
            listHistory.Columns.Add("Date", 120);
            listHistory.Columns.Add("Status", 120);
            listHistory.Columns.Add("User", 120);
            listHistory.Columns.Add("Location", 120);
            Controls.Add(listHistory);
        }

        public Color AlternateRowColor { get; private set; }

        public void Initialize(Color AlternateRowColor)
        {
            this.AlternateRowColor = AlternateRowColor;
        }

        /// <summary>Shows the entries, every other row in the alternate colour.</summary>
        public void SetHistory(System.Data.DataTable History)
        {
            listHistory.Items.Clear();
            foreach (System.Data.DataRow row in History.Rows)
            {
                ListViewItem item = new ListViewItem(Convert.ToString(row[0]));
                for (int i = 1; i < History.Columns.Count && i < listHistory.Columns.Count; i++)
                    item.SubItems.Add(Convert.ToString(row[i]));
                if (listHistory.Items.Count % 2 == 1)
                    item.BackColor = AlternateRowColor;
                listHistory.Items.Add(item);
            }
        }
    }
}
