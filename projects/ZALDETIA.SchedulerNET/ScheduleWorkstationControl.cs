/*
 * Lists workstations in a grid with a tick column and reports which ones are ticked. DataAccess
 * has to be set before Initialize, which reads the alternate row colour from it. It must also be
 * set before ValidInput, which checks each ticked workstation together with the ID set through
 * ScheduleID. Each row's Tag keeps the Workstation it shows, so SelectedWorkcenters hands back
 * those same objects rather than rebuilding them from the cells.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its caller, AddSchedule (its Workstations tab): the
    /// workstations, each ticked to belong to the master schedule; a workstation ticked that another
    /// master schedule uses is refused, as the schedule-to-schedule grid (written from this one)
    /// refuses it.
    /// </summary>
    public class ScheduleWorkstationControl : UserControl
    {
        private readonly DataGridView dgvWorkstations = new DataGridView { Name = "dgvWorkstations", Dock = DockStyle.Fill, AllowUserToAddRows = false,
            AllowUserToDeleteRows = false, RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, BackgroundColor = System.Drawing.Color.White };
        private readonly DataGridViewCheckBoxColumn dgcolCheck = new DataGridViewCheckBoxColumn { Name = "dgcolCheck", HeaderText = "", Width = 35 };
        private BaseDataAccess m_oDA;
        private int m_iScheduleID;

        public ScheduleWorkstationControl()
        {
            dgvWorkstations.Columns.Add(dgcolCheck);
            dgvWorkstations.Columns.Add(new DataGridViewTextBoxColumn { Name = "dgcolName", HeaderText = "Name", ReadOnly = true, Width = 150 });
            dgvWorkstations.Columns.Add(new DataGridViewTextBoxColumn { Name = "dgcolDescription", HeaderText = "Description", ReadOnly = true,
                AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill });
            Controls.Add(dgvWorkstations);
        }

        /// <summary>
        /// Hiding the tick column leaves its values in place, so SelectedWorkcenters still returns
        /// the rows that Initialize ticked.
        /// </summary>
        public bool CheckBoxes
        {
            get { return dgcolCheck.Visible; }
            set { dgcolCheck.Visible = value; }
        }

        public bool MultiSelect
        {
            get { return dgvWorkstations.MultiSelect; }
            set { dgvWorkstations.MultiSelect = value; }
        }

        public BaseDataAccess DataAccess
        {
            set { m_oDA = value; }
        }

        public int ScheduleID
        {
            set { m_iScheduleID = value; }
        }

        /// <summary>Lists every workstation; those of the schedule (matched by ID) come ticked.</summary>
        public void Initialize(List<Workstation> AllWorkstations, List<Workstation> SelectedWorkstations)
        {
            dgvWorkstations.Rows.Clear();
            foreach (Workstation workstation in AllWorkstations)
            {
                // Ticks are matched by ID, so a selected workstation need not be the same object
                // as the one in AllWorkstations. Rows.Add returns the new row's index, which is
                // used to attach the Tag.
                int index = dgvWorkstations.Rows.Add(SelectedWorkstations.Exists(w => w.ID == workstation.ID), workstation.Name, workstation.Description);
                dgvWorkstations.Rows[index].Tag = workstation;
            }
            dgvWorkstations.AlternatingRowsDefaultCellStyle.BackColor = m_oDA.SchedulerConfiguration.AlternateRowColor;
        }

        /// <summary>False, after a warning, when a ticked workstation is in use on another master schedule.</summary>
        public bool ValidInput
        {
            get
            {
                // Stops at the first workstation found in use, so only one warning is shown even
                // when several conflict.
                foreach (Workstation workstation in SelectedWorkcenters)
                {
                    // Passes this control's schedule ID along with the workstation's ID; when
                    // ScheduleID was never set, that value is 0.
                    if (m_oDA.WorkStationInUse(workstation.ID, m_iScheduleID))
                    {
                        ZALDETIABox.Show("WorkStation " + workstation.Name + " is already in use on a master schedule", "Warning", MessageBoxButtons.OK);
                        return false;
                    }
                }
                return true;
            }
        }

        public List<Workstation> SelectedWorkcenters
        {
            get
            {
                // Commits a tick that is still being edited, so a box that was just clicked
                // counts.
                dgvWorkstations.EndEdit();
                List<Workstation> selected = new List<Workstation>();
                foreach (DataGridViewRow row in dgvWorkstations.Rows)
                    if (Convert.ToBoolean(row.Cells[dgcolCheck.Index].Value))
                        selected.Add((Workstation)row.Tag);
                return selected;
            }
        }
    }
}
