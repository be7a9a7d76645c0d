/*
 * Shows a schedule's part optimizations in an editable grid and reads them back. Initialize fills
 * the machine drop-down, adds one row per stored optimization and records the schedule ID.
 * PartOptimizations later turns the edited rows into new PartOptimization objects stamped with
 * that ID, so Initialize has to run first.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its caller, AddSchedule (its Optimization tab): the master
    /// schedule's part optimizations, one row each (the machine, the fixture group, the part number
    /// and its length), added, edited and deleted in the grid; PartOptimizations gives them back
    /// for the schedule, as AddSchedule saves them.
    /// </summary>
    public class SchedulePartOptimizationControl : UserControl
    {
        private readonly DataGridView dgvOptimizations = new DataGridView { Name = "dgvOptimizations", Dock = DockStyle.Fill, RowHeadersVisible = false };
        /// <summary>
        /// Each machine cell stores a MachineID and shows the matching MachineName, both taken from
        /// the list that Initialize binds from GetAllMachinesSchedule.
        /// </summary>
        private readonly DataGridViewComboBoxColumn dgcolMachine = new DataGridViewComboBoxColumn { Name = "dgcolMachine", HeaderText = "Machine", Width = 150,
            DisplayMember = "MachineName", ValueMember = "MachineID" };
        private int m_iScheduleID;

        public SchedulePartOptimizationControl()
        {
            dgvOptimizations.Columns.Add(dgcolMachine);
            dgvOptimizations.Columns.Add(new DataGridViewTextBoxColumn { Name = "dgcolFixtureGroup", HeaderText = "Fixture Group", Width = 120 });
            dgvOptimizations.Columns.Add(new DataGridViewTextBoxColumn { Name = "dgcolPartNumber", HeaderText = "Part Number", Width = 120 });
            // Typing the column as double makes the grid parse entered text into a number before
            // PartOptimizations reads it back.
            dgvOptimizations.Columns.Add(new DataGridViewTextBoxColumn { Name = "dgcolLength", HeaderText = "Length", ValueType = typeof(double) });
            Controls.Add(dgvOptimizations);
        }

        public void Initialize(BaseDataAccess DataAccess, int ScheduleID)
        {
            m_iScheduleID = ScheduleID;
            // The drop-down's source is set before the rows are added, so the MachineIDs added
            // below can be shown as machine names.
            dgcolMachine.DataSource = DataAccess.GetAllMachinesSchedule();
            dgvOptimizations.Rows.Clear();
            foreach (PartOptimization optimization in DataAccess.GetPartOptimizationForSchedule(ScheduleID))
                dgvOptimizations.Rows.Add(optimization.MachineID, optimization.FixtureGroup, optimization.PartNumber, optimization.Length);
        }

        /// <summary>The rows that name a part, for the schedule.</summary>
        public List<PartOptimization> PartOptimizations
        {
            get
            {
                // Commits a cell that is still being edited, so a value typed but not yet left is
                // included.
                dgvOptimizations.EndEdit();
                List<PartOptimization> optimizations = new List<PartOptimization>();
                foreach (DataGridViewRow row in dgvOptimizations.Rows)
                {
                    // The new-row placeholder is skipped, and so is any row whose part number is
                    // empty or only spaces.
                    if (row.IsNewRow || string.IsNullOrWhiteSpace(Convert.ToString(row.Cells["dgcolPartNumber"].Value)))
                        continue;
                    PartOptimization optimization = new PartOptimization();
                    optimization.ScheduleID = m_iScheduleID;
                    // Convert turns an empty cell into 0, so a row with no machine chosen gives
                    // MachineID 0 and a row with no length gives Length 0.
                    optimization.MachineID = Convert.ToInt32(row.Cells[dgcolMachine.Index].Value);
                    optimization.FixtureGroup = Convert.ToString(row.Cells["dgcolFixtureGroup"].Value);
                    optimization.PartNumber = Convert.ToString(row.Cells["dgcolPartNumber"].Value).Trim();
                    optimization.Length = Convert.ToDouble(row.Cells["dgcolLength"].Value);
                    optimizations.Add(optimization);
                }
                return optimizations;
            }
        }
    }
}
