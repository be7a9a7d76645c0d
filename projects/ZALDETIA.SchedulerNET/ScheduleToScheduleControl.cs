/*
 * A Windows Forms user control that lists schedules in a grid with a check box, name and notes
 * column, and lets the user tick some of them. Initialize fills the grid from a full list, ticks
 * rows whose MasterScheduleID appears in a second list, and keeps each Schedule in its row's Tag.
 * SelectedSchedules and the validation properties read the ticks back out of the grid. DataAccess
 * must be set before Initialize or any validation property is used, because they all call into it,
 * and ScheduleID is passed to the in-use checks as the current schedule.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class ScheduleToScheduleControl : UserControl
    {
        /// <summary>
        /// Supplied through DataAccess and used for the alternate row color and the in-use queries.
        /// </summary>
        BaseDataAccess oDA;
        /// <summary>
        /// Stays 0 until ScheduleID is set, and is passed as the second argument to both in-use
        /// queries.
        /// </summary>
        int gScheduleID = 0;

        private Type[] m_oTypes;
        private DataGridView dataGridView1;
        /// <summary>
        /// These indexes match the order the columns are added in InitializeComponent, so
        /// reordering the columns means changing these constants too.
        /// </summary>
        private const Int32 DATACOL_CHECK = 0;
        private const Int32 DATACOL_NAME = 1;
        private const Int32 DATACOL_DESCRIPTION = 2;
        private DataGridViewCheckBoxColumn dgcolCheck;
        private DataGridViewTextBoxColumn dgcolName;
        private DataGridViewTextBoxColumn dgcolDescription;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Shows or hides the check box column used to select schedules
        /// </summary>
        public bool CheckBoxes
        {
            // Hiding the column does not clear the ticks, so ticked rows still count in
            // SelectedSchedules.
            get { return dgcolCheck.Visible; }
            set
            {
                dgcolCheck.Visible = value;
            }
        }

        /// <summary>
        /// Setting MultiSelect to true enables data grid
        /// multiple selection
        /// </summary>
        public bool MultiSelect
        {
            get { return dataGridView1.MultiSelect; }
            set { dataGridView1.MultiSelect = value; }
        }

        public ScheduleToScheduleControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            m_oTypes = new Type[2];
            m_oTypes[0] = typeof(String);
            m_oTypes[1] = typeof(String);
        }

        public BaseDataAccess DataAccess
        {
            set { oDA = value; }
        }

        public int ScheduleID
        {
            set { gScheduleID = value; }
        }

        public List<Schedule> SelectedSchedules
        {
            get { return GetSelectedSchedules(); }
        }


        /// <summary>
        /// The grid is cleared and rebuilt on every call. Rows are matched by MasterScheduleID, so
        /// a selected schedule missing from AllAvailableSchedules gets no row, and rows that are
        /// not matched leave the check cell unset, which RowChecked reads as unticked.
        /// </summary>
        public void Initialize(List<Schedule> AllAvailableSchedules, List<Schedule> SelectedSchedules)
        {
            // The IDs are gathered first so each row needs only a list lookup. For example,
            // selected IDs {3, 7} against available IDs 1 to 5 tick only the row for 3.
            List<Int32> oSelectedSchedulesIDList = new List<Int32>();

            foreach (Schedule workstation in SelectedSchedules)
            {
                oSelectedSchedulesIDList.Add(workstation.MasterScheduleID);
            }

            dataGridView1.Rows.Clear();
            
            foreach (Schedule workstation in AllAvailableSchedules)
            {
                Int32 newRow = dataGridView1.Rows.Add();
                DataGridViewRow newDataRow = dataGridView1.Rows[newRow];

                newDataRow.Cells[DATACOL_NAME].Value = workstation.Name;
                newDataRow.Cells[DATACOL_DESCRIPTION].Value = workstation.Notes;
                // The getters cast this Tag back to Schedule, so only Schedule objects should be
                // stored here.
                newDataRow.Tag = workstation;

                if (oSelectedSchedulesIDList.Contains(workstation.MasterScheduleID))
                {
                    newDataRow.Cells[DATACOL_CHECK].Value = true;
                }
            }
            //alternating color the rows in the plan grid to make it easier to read
            this.dataGridView1.AlternatingRowsDefaultCellStyle.BackColor = oDA.SchedulerConfiguration.AlternateRowColor;
        }


        /// <summary>
        /// Returns true when no rows are ticked. Otherwise it runs one data access query per ticked
        /// row and stops at the first schedule reported in use, showing a warning that names it and
        /// returning false. Reading this property can therefore show a message box.
        /// </summary>
        public bool ValidInput
        {
            get
            {
                Boolean oValidState = true;

                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    if (Convert.ToBoolean(row.Cells[DATACOL_CHECK].Value) == true)
                    {
                        Schedule oWorkStation = (Schedule)row.Tag;
                        if (oDA.WorkStationInUse(oWorkStation.MasterScheduleID, gScheduleID))
                        {
                            oValidState = false;
                            ZALDETIABox.Show("WorkStation " + oWorkStation.Name + " is already in use on a master schedule",
                                "Warning", MessageBoxButtons.OK);
                            break;
                        }
                    }
                }
                return oValidState;
            }
        }

        /// <summary>
        /// The count comes from GetSelectedSchedules. Zero or one ticked row returns true, and two
        /// or more show a warning and return false.
        /// </summary>
        public bool OnlyOneItem
        {
            get
            {
                Boolean oValidState = true;
                if (GetSelectedSchedules().Count > 1)
                {
                    oValidState = false;
                    ZALDETIABox.Show("Parent master schedule can't have more than one workstation !",
                        "Warning", MessageBoxButtons.OK);
                }
                return oValidState;
            }
        }

        private List<Workstation> GetCheckedWorkstations()
        {
            List<Workstation> checkedWorkstations = new List<Workstation>();
            foreach (DataGridViewRow row in dataGridView1.Rows)
            {
                if (Convert.ToBoolean(row.Cells[DATACOL_CHECK].Value) == true)
                {
                    checkedWorkstations.Add((Workstation)row.Tag);
                }
            }
            return checkedWorkstations;
        }

        /// <summary>
        /// Null rows and cells holding DBNull count as unticked, and a cell that was never set
        /// converts to false.
        /// </summary>
        private Boolean RowChecked(DataGridViewRow row)
        {
            Boolean isChecked = false;
            
            if ((row != null) && 
                (row.Cells[DATACOL_CHECK].Value != DBNull.Value))
            {
                isChecked = Convert.ToBoolean(row.Cells[DATACOL_CHECK].Value);
            }

            return isChecked;
        }

        /// <summary>
        /// Works like ValidInput but uses the parent master schedule query and RowChecked, and
        /// stops at the first ticked schedule that is reported in use.
        /// </summary>
        public bool ValidInputParentMSWorkStation
        {
            get
            {
                Boolean oValidState = true;

                //Loop thru the rows and make sure no selected workstation is already part of pms
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    if (RowChecked(row))
                    {
                        Schedule oWorkStation = (Schedule)row.Tag;
                        if (oDA.WorkStationInUseForPMS(oWorkStation.MasterScheduleID, gScheduleID))
                        {
                            oValidState = false;
                            ZALDETIABox.Show("WorkStation " + oWorkStation.Name + " is already in use on a parent master schedule",
                                "Warning", MessageBoxButtons.OK);
                            break;
                        }
                    }
                }
                return oValidState;
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only when disposing is true, that is, on an
            // explicit Dispose rather than from a finalizer.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.dgcolCheck = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.dgcolName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgcolDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToResizeColumns = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.BackgroundColor = System.Drawing.Color.White;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dgcolCheck,
            this.dgcolName,
            this.dgcolDescription});
            this.dataGridView1.Location = new System.Drawing.Point(0, 0);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView1.Size = new System.Drawing.Size(424, 184);
            this.dataGridView1.TabIndex = 0;
            // 
            // dgcolCheck
            // 
            this.dgcolCheck.HeaderText = "";
            this.dgcolCheck.MinimumWidth = 35;
            this.dgcolCheck.Name = "dgcolCheck";
            this.dgcolCheck.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.dgcolCheck.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.dgcolCheck.Width = 35;
            // 
            // dgcolName
            // 
            this.dgcolName.HeaderText = "Name";
            this.dgcolName.Name = "dgcolName";
            this.dgcolName.ReadOnly = true;
            this.dgcolName.Width = 150;
            // 
            // dgcolDescription
            // 
            this.dgcolDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgcolDescription.HeaderText = "Description";
            this.dgcolDescription.Name = "dgcolDescription";
            this.dgcolDescription.ReadOnly = true;
            // 
            // ScheduleToScheduleControl
            // 
            this.Controls.Add(this.dataGridView1);
            this.Name = "ScheduleToScheduleControl";
            this.Size = new System.Drawing.Size(424, 184);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Returns the Schedules from the Tags of ticked rows in grid order, as a new list on each
        /// call, so changing the returned list does not change the grid.
        /// </summary>
        private List<Schedule> GetSelectedSchedules()
        {
            List<Schedule> selectedSchedules = new List<Schedule>();
            foreach (DataGridViewRow row in dataGridView1.Rows)
            {
                if (RowChecked(row))
                {
                    selectedSchedules.Add((Schedule)row.Tag);
                }
            }
            return selectedSchedules;
        }
    }
}
