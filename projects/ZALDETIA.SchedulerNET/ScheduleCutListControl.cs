/*
 * A Windows Forms user control that lists reports in a grid, each row with a selection check box
 * and a release-default check box, and lets the user choose which reports to use. Initialize must
 * run before anything else: it stores the data access object and configuration, adds one row per
 * report, and pre-checks rows whose ID is in the selected list. Each row's Tag holds the report
 * object that the settings dialog and the defaults button edit, after which they refresh that
 * row's view and printer cells. SelectedReports reads the check boxes back and copies each checked
 * row's release-default state onto its tagged report. Entering any cell raises MakeDirty.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.User;
using ZALDETIA.View;
using System.Runtime.CompilerServices;

namespace ZALDETIA.SchedulerNET
{
    public class ScheduleCutListControl : UserControl
    {
        private DataGridView dgvReports;
        private Button btnDefaults;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private DataGridViewCheckBoxColumn colCheck;
        private DataGridViewCheckBoxColumn dgcolReleaseDefault;
        private DataGridViewTextBoxColumn colName;
        private DataGridViewTextBoxColumn colDescription;
        private DataGridViewTextBoxColumn colView;
        private DataGridViewTextBoxColumn colPrinterName;
        private System.ComponentModel.Container components;
        /// <summary>
        /// Number of rows that Initialize checked because their ID was in the selected list.
        /// </summary>
        private int m_iOriginalNumChecked;
        private clsUser m_clsUser;
        private BaseDataAccess m_oDA;
        private Type[] m_oTypes;
        private Button buttonChangeView;
        /// <summary>
        /// Full-list reports keyed by ID, used by UpdateReportSettings to restore original printer
        /// values. Initialize does not clear it, so Dictionary.Add throws on a duplicate ID,
        /// including when the same reports are passed to a second Initialize call.
        /// </summary>
        private Dictionary<string, SchedulerActiveReport> mAllReports = new Dictionary<string, SchedulerActiveReport>();
        private SchedulerConfiguration m_SchedulerConfiguration;

        /// <summary>
        /// Constructor
        /// </summary>
        public ScheduleCutListControl()
        {
            InitializeComponent();
            m_oTypes = new Type[3];
            m_oTypes[0] = typeof(string);
            m_oTypes[1] = typeof(string);
            m_oTypes[2] = typeof(string);
            m_iOriginalNumChecked = 0;
        }

        /// <summary>
        /// This routine is used to initialize the user control.
        /// </summary>
        /// <param name="AllReports">An ArrayList of all available reports.</param>
        /// <param name="SelectedReports">An ArrayList of all "Selected" reports.</param>
        /// <param name="oDA">An BaseDataAccess object.</param>
        public void Initialize(   ArrayList AllReports,
                                  ArrayList SelectedReports,
                                  BaseDataAccess oDA,
                                  clsUser oclsUser,
                                  SchedulerConfiguration oSchedulerConfiguration)
        {
            m_SchedulerConfiguration = oSchedulerConfiguration;
            m_clsUser = oclsUser;
            m_oDA = oDA;
            dgvReports.AlternatingRowsDefaultCellStyle.BackColor = oSchedulerConfiguration.AlternateRowColor;

            // IDs of the selected reports, used to test each row of the full list for membership.
            List<string> lSelectedIDs = new List<string>(); ;
            foreach(SchedulerActiveReport selReport in SelectedReports)
            {
                lSelectedIDs.Add(selReport.ID);
            }

            // Clearing first keeps a repeated Initialize call from stacking rows on top of the old
            // ones.
            dgvReports.Rows.Clear();          
            //populate the datagrid
            foreach (SchedulerActiveReport r in AllReports)
            {
                mAllReports.Add(r.ID, r);
                // The values must follow the column order set in InitializeComponent: colCheck,
                // dgcolReleaseDefault, colName, colDescription, colView, colPrinterName.
                int index = dgvReports.Rows.Add(   false,
                                                   false,
                                                   r.Name,
                                                   r.Description,
                                                   r.ViewName,
                                                   r.PrinterName);

                DataGridViewRow oRow = dgvReports.Rows[index];
                // By default the Tag is the full-list object, so settings edits on an unselected
                // row change the same instance held in mAllReports.
                oRow.Tag = r;

                if (lSelectedIDs.Contains(r.ID))
                {
                    oRow.Cells[colCheck.Index].Value = true;
                    m_iOriginalNumChecked += 1; 
                    // For a selected report, the row shows the selected copy's view, printer and
                    // release default, and its Tag is replaced by that copy. For example, if
                    // full-list report A has printer P1 and selected A has P2, the row shows P2
                    // and later edits go to the selected copy.
                    foreach (SchedulerActiveReport AR in SelectedReports)
                    {
                        if (AR.ID == r.ID)
                        {
                            oRow.Cells[colView.Index].Value = AR.ViewName;
                            oRow.Cells[colPrinterName.Index].Value = AR.PrinterName;
                            oRow.Tag = AR;
                            ((DataGridViewCheckBoxCell)(oRow.Cells[dgcolReleaseDefault.Index])).Value = AR.ReleaseDefault;
                            break;
                        }
                    }
                }
            }
        }

        public bool ValidInput
        {
            get
            {
                // Always true; the control imposes no validation of its own.
                return true;
            }
        }

        /// <summary>
        /// This routine retrieves the reports that are checked in the grid.
        /// </summary>
        public ArrayList SelectedReports
        {
            get
            {
                return GetSelectedReports();
            }
        }

        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.buttonChangeView = new System.Windows.Forms.Button();
            this.dgvReports = new System.Windows.Forms.DataGridView();
            this.btnDefaults = new System.Windows.Forms.Button();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colCheck = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.dgcolReleaseDefault = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colView = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPrinterName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvReports)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonChangeView
            // 
            this.buttonChangeView.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonChangeView.Location = new System.Drawing.Point(355, 186);
            this.buttonChangeView.Name = "buttonChangeView";
            this.buttonChangeView.Size = new System.Drawing.Size(114, 23);
            this.buttonChangeView.TabIndex = 2;
            this.buttonChangeView.Text = "&Report Settings...";
            this.buttonChangeView.Click += new System.EventHandler(this.buttonChangeView_Click);
            // 
            // dgvReports
            // 
            this.dgvReports.AllowUserToAddRows = false;
            this.dgvReports.AllowUserToDeleteRows = false;
            this.dgvReports.AllowUserToResizeRows = false;
            this.dgvReports.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvReports.BackgroundColor = System.Drawing.Color.White;
            this.dgvReports.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvReports.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colCheck,
            this.dgcolReleaseDefault,
            this.colName,
            this.colDescription,
            this.colView,
            this.colPrinterName});
            this.dgvReports.Location = new System.Drawing.Point(0, 0);
            this.dgvReports.Name = "dgvReports";
            this.dgvReports.RowHeadersVisible = false;
            this.dgvReports.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvReports.Size = new System.Drawing.Size(476, 180);
            this.dgvReports.TabIndex = 0;
            this.dgvReports.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellDoubleClick);
            this.dgvReports.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellEnter);
            this.dgvReports.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellContentClick);
            // 
            // btnDefaults
            // 
            this.btnDefaults.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDefaults.Location = new System.Drawing.Point(235, 186);
            this.btnDefaults.Name = "btnDefaults";
            this.btnDefaults.Size = new System.Drawing.Size(114, 23);
            this.btnDefaults.TabIndex = 1;
            this.btnDefaults.Text = "&Use Report Defaults";
            this.btnDefaults.Click += new System.EventHandler(this.btnDefaults_Click);
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn1.HeaderText = "Name";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn2.HeaderText = "Description";
            this.dataGridViewTextBoxColumn2.MinimumWidth = 200;
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn3.HeaderText = "View";
            this.dataGridViewTextBoxColumn3.MinimumWidth = 90;
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            this.dataGridViewTextBoxColumn3.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn4.HeaderText = "Printer";
            this.dataGridViewTextBoxColumn4.MinimumWidth = 90;
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            this.dataGridViewTextBoxColumn4.ReadOnly = true;
            // 
            // colCheck
            // 
            this.colCheck.HeaderText = "";
            this.colCheck.MinimumWidth = 35;
            this.colCheck.Name = "colCheck";
            this.colCheck.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colCheck.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.colCheck.Width = 35;
            // 
            // dgcolReleaseDefault
            // 
            this.dgcolReleaseDefault.HeaderText = "Release Default";
            this.dgcolReleaseDefault.Name = "dgcolReleaseDefault";
            this.dgcolReleaseDefault.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colName
            // 
            this.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colName.HeaderText = "Name";
            this.colName.Name = "colName";
            this.colName.ReadOnly = true;
            // 
            // colDescription
            // 
            this.colDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colDescription.HeaderText = "Description";
            this.colDescription.MinimumWidth = 200;
            this.colDescription.Name = "colDescription";
            this.colDescription.ReadOnly = true;
            // 
            // colView
            // 
            this.colView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colView.HeaderText = "View";
            this.colView.MinimumWidth = 90;
            this.colView.Name = "colView";
            this.colView.ReadOnly = true;
            // 
            // colPrinterName
            // 
            this.colPrinterName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colPrinterName.HeaderText = "Printer";
            this.colPrinterName.MinimumWidth = 90;
            this.colPrinterName.Name = "colPrinterName";
            this.colPrinterName.ReadOnly = true;
            // 
            // ScheduleCutListControl
            // 
            this.Controls.Add(this.btnDefaults);
            this.Controls.Add(this.dgvReports);
            this.Controls.Add(this.buttonChangeView);
            this.Name = "ScheduleCutListControl";
            this.Size = new System.Drawing.Size(476, 216);
            ((System.ComponentModel.ISupportInitialize)(this.dgvReports)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion Component Designer generated code

        //The grid has Rows
        //this function loops through those, collecting the checked reports.
        private ArrayList GetSelectedReports()
        {
            ArrayList SelectedReports = new ArrayList();

            foreach (DataGridViewRow r in dgvReports.Rows)
            {
                if (RowChecked(r))
                {
                    ((SchedulerActiveReport)r.Tag).ReleaseDefault = Convert.ToBoolean(r.Cells["dgcolReleaseDefault"].Value);
                    SelectedReports.Add((SchedulerActiveReport)r.Tag);
                }
            }

            return SelectedReports;
        }

        private bool RowChecked(DataGridViewRow row)
        {
            bool bReturn = false;

            if (row != null)
            {
                // A DBNull cell counts as unchecked; a null value also ends up false through
                // Convert.ToBoolean.
                if (row.Cells[colCheck.Index].Value != System.DBNull.Value)
                {
                    bReturn = Convert.ToBoolean(row.Cells[colCheck.Index].Value);
                }
            } 
            return bReturn;
        }

        /// <summary>
        /// This routine handles the <Click> <Event> for the ChangeView Button.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonChangeView_Click(object sender, EventArgs e)
        {
            // With full-row selection the user can pick several rows, so anything other than
            // exactly one selected row produces the warning.
            if (dgvReports.SelectedRows.Count == 1)
            {
                UpdateReportSettings();
            }
            else
            {
                ZALDETIABox.Show("Please select a report.", "Warning", MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Also reached from a double click without the single-row check, in which case the first
        /// selected row is used.
        /// </summary>
        private void UpdateReportSettings()
        {
            // Make sure one is selected
            if (dgvReports.SelectedRows.Count < 1)
            {
                return;
            }

            DataGridViewRow row = dgvReports.SelectedRows[0];
            SchedulerActiveReport oReport = (SchedulerActiveReport)row.Tag;
            List<IView> lstViews = m_oDA.GetAllViews();
            // The generated default view is put at position 0, ahead of the views returned by data
            // access.
            lstViews.Insert(0, WorkOrderView.GenerateDefaultView());

            using (FormReportSettings frm = new FormReportSettings(m_SchedulerConfiguration))
            {
                frm.Views = lstViews;
                frm.ViewID = oReport.ViewID;
                frm.QuantityToPrint = oReport.QuantityToPrint;
                frm.PrinterName = oReport.PrinterName;
                frm.DefaultPrinter = oReport.DefaultPrinter;

                frm.ShowDialog(this);

                if (frm.DialogResult == DialogResult.OK)
                {
                    SchedulerActiveReport oOriginal = mAllReports[oReport.ID];
                    // The printer name is captured before the assignments below because oReport
                    // may be the same instance as oOriginal, and the assignment to PrinterName
                    // would overwrite it.
                    var originalPrinterName = oOriginal.PrinterName;
                    oReport.ViewID = frm.ViewID;
                    oReport.QuantityToPrint = frm.QuantityToPrint;
                    oReport.PrinterName = frm.PrinterName;
                    oReport.ViewName = frm.ViewName;

                    // When the dialog reports cleared fields, only the printer values go back to
                    // the full-list values. View and quantity keep what the dialog returned.
                    if (frm.ClearedFields)
                    {
                        oReport.DefaultPrinter = oOriginal.DefaultPrinter;
                        oReport.PrinterName = originalPrinterName;
                    }
                    else
                        oReport.DefaultPrinter = frm.DefaultPrinter;

                    // The cells are not bound to the Tag, so they must be updated by hand after
                    // the report changes.
                    row.Cells[colView.Index].Value = oReport.ViewName;
                    row.Cells[colPrinterName.Index].Value = oReport.PrinterName;
                }
            }
        }

        private void dataGridView1_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            // The null check is needed because no handler may be attached; the event fires on
            // every cell entry.
            if (MakeDirty != null)
            {
                MakeDirty(sender, e);
            }
        }

        private void dataGridView1_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // Acts on the selected row, not on e.RowIndex, so a double click on a header still
            // opens the settings for the current selection.
            UpdateReportSettings();
        }

        private void btnDefaults_Click(object sender, EventArgs e)
        {
            // Applies to every selected row. It resets the view and printer name to the report
            // defaults, but QuantityToPrint and DefaultPrinter are left unchanged.
            foreach (DataGridViewRow row in dgvReports.SelectedRows)
            {
                SchedulerActiveReport report = (SchedulerActiveReport)row.Tag;

                //Reset View information
                report.ViewID = report.DefaultViewID;
                report.ViewName = report.DefaultViewName;
                row.Cells[colView.Index].Value = report.ViewName;

                //Reset Printer
                report.PrinterName = report.DefaultPrinterName;
                row.Cells[colPrinterName.Index].Value = report.PrinterName;
            }
        }

        private void dataGridView1_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // EditedFormattedValue is read because the check box value is not yet committed when
            // CellContentClick fires. These two blocks keep the rule that a release default
            // implies selection: unchecking a row clears its release default, and checking release
            // default checks the row.
            if (e.RowIndex != -1
                &&
                e.ColumnIndex == dgvReports.Columns["colCheck"].Index)
            {
                if (!Convert.ToBoolean(dgvReports.Rows[e.RowIndex].Cells["colCheck"].EditedFormattedValue))
                {
                    dgvReports.Rows[e.RowIndex].Cells["dgcolReleaseDefault"].Value = false;
                }
            }

            if (e.RowIndex != -1
                &&
                e.ColumnIndex == dgvReports.Columns["dgcolReleaseDefault"].Index)
            {
                if (Convert.ToBoolean(dgvReports.Rows[e.RowIndex].Cells["dgcolReleaseDefault"].EditedFormattedValue))
                {
                    dgvReports.Rows[e.RowIndex].Cells["colCheck"].Value = true;
                }
            }
        }

        #region Event Handler Delegates
        /// <summary>
        /// Raised from CellEnter so the host can mark its data as changed.
        /// </summary>
        public event EventHandler MakeDirty;
        #endregion Event Handler Delegates
    }
}
