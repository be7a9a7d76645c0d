/*
 * Shows every machine in a grid with a selection box, a release default box, its name and its
 * view, and returns the ticked machines with their release default flags. Initialize fills the
 * rows and tags each one with a MachineSchedule object. It ticks a row when that machine's ID
 * appears among the selected machines. The grid handlers keep the two checkboxes consistent and
 * raise MakeDirty on checkbox clicks. SelectedMachines reads the tags back, and the view button
 * edits the tagged machine's ViewID in place.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    public partial class ScheduleMachinesControl : UserControl
    {
        #region Class Members

        /// <summary>
        /// Set to zero by the constructor and raised once by Initialize for each row it ticks.
        /// </summary>
        private int m_iOriginalNumChecked;

        #endregion
        #region Constructors

        public ScheduleMachinesControl()
        {
            InitializeComponent();
            m_oTypes = new Type[2] { typeof(string), typeof(string) };
            m_iOriginalNumChecked = 0;
        }

        #endregion
        #region Methods
        public event EventHandler MakeDirty;

        /// <summary>
        /// Raises MakeDirty only when there is a subscriber and the click falls in one of the two
        /// checkbox columns.
        /// </summary>
        private void dgvMain_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (MakeDirty != null)
            {
                if (e.ColumnIndex == dgvMain.Columns["dgcolChecked"].Index || e.ColumnIndex == dgvMain.Columns["dgcolReleaseDefault"].Index)
                {
                    MakeDirty(sender, e);
                }
            }
        }

        /// <summary>
        /// EditedFormattedValue gives the state the click has just produced, before it is
        /// committed, so these tests see the new value. Unticking the selection box clears release
        /// default, and ticking release default ticks the selection box. Clicks on the header row,
        /// index -1, are ignored.
        /// </summary>
        private void dgvMain_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1)
            {
                if (e.ColumnIndex == dgvMain.Columns["dgcolChecked"].Index && !(Convert.ToBoolean(dgvMain.Rows[e.RowIndex].Cells["dgcolChecked"].EditedFormattedValue)))
                {
                    dgvMain.Rows[e.RowIndex].Cells["dgcolReleaseDefault"].Value = false;
                }
                else if (e.ColumnIndex == dgvMain.Columns["dgcolReleaseDefault"].Index && Convert.ToBoolean(dgvMain.Rows[e.RowIndex].Cells["dgcolReleaseDefault"].EditedFormattedValue))
                {
                    dgvMain.Rows[e.RowIndex].Cells["dgcolChecked"].Value = true;
                }
            }
        }

        /// <summary>
        /// Appends rows without clearing existing ones. For a selected machine, the row tag and
        /// view name come from the first matching SelectedMachines entry, and its ReleaseDefault
        /// fills the second box. For example, AllMachines with IDs 1, 2 and 3 and SelectedMachines
        /// with ID 2 give three rows, with only the second ticked.
        /// </summary>
        public void Initialize(List<MachineSchedule> AllMachines, List<MachineSchedule> SelectedMachines, BaseDataAccess oDA, User.clsUser oclsUser)
        {
            m_clsUser = oclsUser;
            m_oDA = oDA;
            this.dgvMain.AlternatingRowsDefaultCellStyle.BackColor = m_oDA.SchedulerConfiguration.AlternateRowColor;
            List<int> oSelectedMachineIDs = new List<int>();
            foreach (MachineSchedule oSelectedMachine in SelectedMachines)
            {
                oSelectedMachineIDs.Add(oSelectedMachine.MachineID);
            }
            foreach (MachineSchedule oMachine in AllMachines)
            {
                int rowIndex = dgvMain.Rows.Add();
                DataGridViewRow row = dgvMain.Rows[rowIndex];
                row.Cells["dgcolMachineName"].Value = oMachine.MachineName;
                row.Cells["dgcolView"].Value = oMachine.ViewName;
                row.Tag = oMachine;

                if (oSelectedMachineIDs.Contains(oMachine.MachineID))
                {
                    row.Cells["dgcolChecked"].Value = true;
                    m_iOriginalNumChecked++;
                    for (int i = 0; i < SelectedMachines.Count; i++)
                    {
                        MachineSchedule oMc = SelectedMachines[i];
                        if (oMc.MachineID == oMachine.MachineID)
                        {
                            row.Cells["dgcolView"].Value = oMc.ViewName;
                            row.Tag = oMc;
                            ((DataGridViewCheckBoxCell)row.Cells["dgcolReleaseDefault"]).Value = oMc.ReleaseDefault;
                            break;
                        }
                    }
                }
            }
        }
        #endregion
        #region Properties

        /// <summary>
        /// Returns true in every case.
        /// </summary>
        public bool ValidInput
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Builds a new list on each read, so callers get the grid's current state.
        /// </summary>
        public List<MachineSchedule> SelectedMachines
        {
            get
            {
                return GetSelectedMachines();
            }
        }
        #endregion
        #region Members

        /// <summary>
        /// Set by Initialize; the view button uses it to load the list of views.
        /// </summary>
        private BaseDataAccess m_oDA;
        private User.clsUser m_clsUser;
        private Type[] m_oTypes;

        #endregion
        #region Methods

        /// <summary>
        /// Convert.ToBoolean turns an unset cell value, null, into false, so rows that were never
        /// ticked are skipped. ReleaseDefault is written back into each tagged object, and the
        /// returned list holds those same instances.
        /// </summary>
        private List<MachineSchedule> GetSelectedMachines()
        {
            List<MachineSchedule> oMachines = new List<MachineSchedule>();
            foreach (DataGridViewRow row in dgvMain.Rows)
            {
                if (Convert.ToBoolean(row.Cells["dgcolChecked"].Value))
                {
                    ((MachineSchedule)row.Tag).ReleaseDefault = Convert.ToBoolean(row.Cells["dgcolReleaseDefault"].Value);                    
                    oMachines.Add((MachineSchedule)row.Tag);
                }
            }

            return oMachines;
        }

        /// <summary>
        /// Needs exactly one selected row and warns otherwise. The dialog opens with the view whose
        /// ID matches the machine's ViewID, the last one if several match. On OK, only the tagged
        /// machine's ViewID and the View cell text change. The form is disposed explicitly because
        /// ShowDialog does not dispose it on close.
        /// </summary>
        private void buttonChangeView_Click(object sender, EventArgs e)
        {
            if (dgvMain.SelectedRows.Count == 1)
            {
                DataGridViewRow row = dgvMain.SelectedRows[0];
                MachineSchedule machine = (MachineSchedule)row.Tag;
                List<IView> oIViews = m_oDA.GetAllViews(true);
                FormChangeView oForm = new FormChangeView(oIViews);
                foreach (IView oView in oIViews)
                {
                    if (oView.ID == machine.ViewID)
                    {
                        oForm.SelectedView = oView;
                    }
                }

                oForm.ShowDialog(this);

                if (oForm.DialogResult == DialogResult.OK)
                {
                    IView oViewResult = oForm.SelectedView;
                    machine.ViewID = oViewResult.ID;
                    row.Cells["dgcolView"].Value = oViewResult.Name;
                }

                oForm.Dispose();
            }
            else
            {
                ZALDETIABox.Show("Please select a machine.", "Warning", MessageBoxButtons.OK);
            }
        }

        #endregion
    }
}
