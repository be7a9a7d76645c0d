/*
 * Draws a read-only schedule chart of work-order assemblies in a DataGridView, with one grid row
 * per row of the first table in the given data set. Initialize first reads every row into a
 * WorkOrderAssemblyRow while finding the earliest and latest relevant dates. It then adds fixed
 * information columns and one image column per calendar day in that span, and fills each row with
 * its text, ship and completion icons and lead-time cells coloured by status. IsExcluded decides
 * which days are non-working and greys them, using exclusion fields that only the five-argument
 * Initialize sets; those fields persist, so a later three-argument call reuses them.
 */
namespace ZALDETIA.TrackingShared
{
    using TormeVex.Scheduling;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    
    public class CtlWorkOrderAssembliesChart : UserControl
    {
        // Fields
        private Color m_oColorPastDue;
        /// <summary>
        /// Status bar colours, assigned in the constructor and mirrored onto the legend labels
        /// there; Initialize reads them when painting lead-time cells.
        /// </summary>
        private Color m_oColorScheduled;
        private Color m_oColorWIP;
        private Color m_oColorComplete;
        /// <summary>
        /// Global non-working dates, matched by calendar day only. They are set by the
        /// five-argument Initialize and kept for later calls; while this and the per-schedule map
        /// are both null, IsExcluded treats weekends as the non-working days instead.
        /// </summary>
        private List<DateTime> m_oExclusionDates = null;
        /// <summary>
        /// Maps a date to the master schedule IDs that are off on it; lookups use Date, so keys
        /// need a zero time of day to match.
        /// </summary>
        private Dictionary<DateTime, List<int> > m_dcExclusionDatesToMasterSchedules = null;
        private IContainer components;
        private DataGridView dgvMain;
        private TableLayoutPanel tableLayoutPanel1;
        private Label lblPastDue;
        private Label lblInProduction;
        private Label lblCompleteColor;
        private Label lblNotStarted;
        private PictureBox pictureBox1;
        private PictureBox pictureBox2;
        private Label label6;
        private Label label7;

        // Methods
        public CtlWorkOrderAssembliesChart()
        {
            // The designer layout must run first, since it creates the legend labels recoloured
            // below; the label colours it sets are overwritten here. White text is set only on the
            // not-started label, the one on the blue background.
            this.InitializeComponent();
            this.m_oColorPastDue = Color.Red;
            this.m_oColorScheduled = Color.Blue;
            this.m_oColorWIP = Color.Yellow;
            this.m_oColorComplete = Color.Green;
            this.lblCompleteColor.BackColor = this.m_oColorComplete;
            this.lblPastDue.BackColor = this.m_oColorPastDue;
            this.lblInProduction.BackColor = this.m_oColorWIP;
            this.lblNotStarted.BackColor = this.m_oColorScheduled;
            this.lblNotStarted.ForeColor = Color.White;
        }

        /// <summary>
        /// Stores both exclusion sources before delegating, so IsExcluded sees them while the day
        /// columns and bars are built. Either may be null; passing both null brings back the
        /// weekend fallback.
        /// </summary>
        public void Initialize(DataSet dsWorkOrderAssemblyData, List<DateTime> oExclusionDates, Dictionary<DateTime, List<int> > masterScheduleExclusionDates, bool bChangeStartForm, bool showAssemblyDescription)
        {
            this.m_oExclusionDates = oExclusionDates;
            this.m_dcExclusionDatesToMasterSchedules = masterScheduleExclusionDates;
            this.Initialize(dsWorkOrderAssemblyData, bChangeStartForm, showAssemblyDescription);
        }

        /// <summary>
        /// Rebuilds the grid from the first table, reading StartDate, LeadTime, Status, Name,
        /// Description, ScheduleName, SequenceNumber, PlanShipDate, DateCompleted,
        /// SalesOrderNumber, WorkOrderNumber and MasterScheduleID by name. A DBNull in most of them
        /// becomes MinValue, zero or an empty string. The first pass collects rows and the date
        /// span; then the fixed columns, the day columns and each row's cells are filled in that
        /// order.
        /// </summary>
        public void Initialize(DataSet dsWorkOrderAssemblyData, bool bChangeStartForm, bool showAssemblyDescription)
        {
            int i;
            DataTable dataTable = dsWorkOrderAssemblyData.Tables[0];
            List<CtlWorkOrderAssembliesChart.WorkOrderAssemblyRow> assemblyRows = new List<CtlWorkOrderAssembliesChart.WorkOrderAssemblyRow>();
            // earlier starts at MaxValue and dtEnd at MinValue so the first real date replaces
            // each; MinValue dates in a row stand for missing and are skipped.
            DateTime earlier = DateTime.MaxValue;
            DateTime dtEnd = DateTime.MinValue;
            string salesOrder = "";
            string workOrder = "";
            foreach (DataRow row in dataTable.Rows)
            {
                DateTime dtStart = DateTime.MinValue;
                int iLeadTime = 0;
                int iStatus = 0;
                string strName = "";
                string strDescription = "";
                string strSchedule = "";
                string strSequenceNum = "";
                DateTime dtPlanShipDate = DateTime.MinValue;
                DateTime dtCompleteDate = DateTime.MinValue;
                int masterScheduleID = 0;
                
                if (row["StartDate"] != DBNull.Value)
                {
                    dtStart = Convert.ToDateTime(row["StartDate"]);
                }

                if (row["LeadTime"] != DBNull.Value)
                {
                    iLeadTime = Convert.ToInt32(row["LeadTime"]);
                }

                if (row["Status"] != DBNull.Value)
                {
                    iStatus = Convert.ToInt32(row["Status"]);
                }

                if (row["Name"] != DBNull.Value)
                {
                    strName = row["Name"].ToString();
                }

                if (row["Description"] != DBNull.Value)
                {
                    strDescription = row["Description"].ToString();
                }

                if (row["ScheduleName"] != DBNull.Value)
                {
                    strSchedule = row["ScheduleName"].ToString();
                }

                if (row["SequenceNumber"] != DBNull.Value)
                {
                    strSequenceNum = row["SequenceNumber"].ToString();
                }

                if (row["PlanShipDate"] != DBNull.Value)
                {
                    dtPlanShipDate = Convert.ToDateTime(row["PlanShipDate"]);
                }

                if (row["DateCompleted"] != DBNull.Value)
                {
                    dtCompleteDate = Convert.ToDateTime(row["DateCompleted"]);
                }

                if (row["SalesOrderNumber"] != DBNull.Value)
                {
                    salesOrder = System.Convert.ToString(row["SalesOrderNumber"]);
                }

                if (row["WorkOrderNumber"] != DBNull.Value)
                {
                    workOrder = System.Convert.ToString(row["WorkOrderNumber"]);
                }

                if (row["MasterScheduleID"] != DBNull.Value)
                {
                    masterScheduleID = Convert.ToInt32(row["MasterScheduleID"]);
                }

                assemblyRows.Add(new CtlWorkOrderAssembliesChart.WorkOrderAssemblyRow(dtStart, iLeadTime, iStatus, strName, strDescription, strSchedule, strSequenceNum, dtPlanShipDate, dtCompleteDate, salesOrder, workOrder, masterScheduleID));
                // The chart starts at the earliest start, completion or planned ship date, so an
                // assembly completed or shipping before its start still gets a column for that
                // day.
                if ((dtStart != DateTime.MinValue) && (dtStart < earlier))
                {
                    earlier = dtStart;
                }
                if ((dtCompleteDate != DateTime.MinValue) && (dtCompleteDate < earlier))
                {
                    earlier = dtCompleteDate;
                }
                if ((dtPlanShipDate != DateTime.MinValue) && (dtPlanShipDate < earlier))
                {
                    earlier = dtPlanShipDate;
                }
                // A ship or completion date widens the end only when it lies at least one whole
                // day after the row's start. For example, a start at day 0 08:00 and a ship date
                // at day 0 20:00 give Days = 0 and leave dtEnd unchanged. With no start date the
                // difference is huge and the date always counts.
                if ((dtPlanShipDate != DateTime.MinValue) && (dtPlanShipDate > dtEnd) )
                {
                    TimeSpan tsDCDiff = dtPlanShipDate.Subtract(dtStart);
                    if(tsDCDiff.Days > 0)
                    {
                        dtEnd = dtPlanShipDate;
                    }
                }
                if ((dtCompleteDate != DateTime.MinValue) && (dtCompleteDate > dtEnd) )
                {
                    TimeSpan tsDCDiff = dtCompleteDate.Subtract(dtStart);
                    if(tsDCDiff.Days > 0)
                    {
                        dtEnd = dtCompleteDate;
                    }
                }
                // Start plus LeadTime calendar days also widens the span, although painting later
                // counts only working days against the lead time.
                if ((dtStart != DateTime.MinValue) && ((dtStart.AddDays((double) iLeadTime)) > dtEnd))
                {
                    dtEnd = dtStart.AddDays((double) iLeadTime);
                }
            }
            // Any partial day rounds up. With earlier at day 0 08:00 and dtEnd at day 3 20:00 the
            // difference is 3.5 days, so iNumDays is 4, and the loop below adds iNumDays + 1 = 5
            // day columns starting at earlier.
            TimeSpan tsDateDifference = new TimeSpan(dtEnd.Ticks - earlier.Ticks);
            int iNumDays = 0;
            if (tsDateDifference.TotalDays == tsDateDifference.Days)
            {
                iNumDays = tsDateDifference.Days;
            }
            else
            {
                iNumDays = tsDateDifference.Days + 1;
            }
            // The fixed information columns come first, and which ones exist depends on the two
            // flags. The later writes to the Description and order-number cells therefore sit
            // behind the same flags.
            this.dgvMain.Columns.Clear();
            this.dgvMain.Columns.Add("dgcolName", "Name");
            if (showAssemblyDescription)
            {
                this.dgvMain.Columns.Add("dgcolDesc", "Description");
                this.dgvMain.Columns["dgcolDesc"].Width = 80;
                this.dgvMain.Columns["dgcolDesc"].Resizable = DataGridViewTriState.True;
            }
            this.dgvMain.Columns.Add("dgcolSchedule", "Schedule");
            if (bChangeStartForm)
            {
                this.dgvMain.Columns.Add("dgcolWorkOrderNum", "Work Order #");
                this.dgvMain.Columns.Add("dgcolSalesOrderNum", "Sales Order #");
                this.dgvMain.Columns["dgcolWorkOrderNum"].Width = 80;
                this.dgvMain.Columns["dgcolSalesOrderNum"].Width = 80;
                this.dgvMain.Columns["dgcolWorkOrderNum"].Resizable = DataGridViewTriState.True;
                this.dgvMain.Columns["dgcolSalesOrderNum"].Resizable = DataGridViewTriState.True;


            }
            this.dgvMain.Columns.Add("dgcolStartDate", "Start Date");
            this.dgvMain.Columns.Add("dgcolLeadTime", "Lead Time");
            this.dgvMain.Columns.Add("dgcolStatus", "Status");
            this.dgvMain.Columns["dgcolName"].Width = 80;
            this.dgvMain.Columns["dgcolSchedule"].Width = 80;
            this.dgvMain.Columns["dgcolStatus"].Width = 80;
            this.dgvMain.Columns["dgcolStartDate"].Width = 80;
            this.dgvMain.Columns["dgcolLeadTime"].Width = 80;
            this.dgvMain.Columns["dgcolName"].Resizable = DataGridViewTriState.True;
            this.dgvMain.Columns["dgcolSchedule"].Resizable = DataGridViewTriState.True;
            this.dgvMain.Columns["dgcolStatus"].Resizable = DataGridViewTriState.True;
            this.dgvMain.Columns["dgcolStartDate"].Resizable = DataGridViewTriState.True;
            this.dgvMain.Columns["dgcolLeadTime"].Resizable = DataGridViewTriState.True;
            // The count of fixed columns is 5 with neither flag, 6 or 7 with one and 8 with both.
            // It is the index of the first day column and the offset added to every day index
            // below. Freezing the last fixed column freezes it and every column to its left, so
            // they stay in view while the days scroll.
            int iLastCommonCol = this.dgvMain.Columns.Count;
            this.dgvMain.Columns[iLastCommonCol - 1].Frozen = true;
            // Header height is held fixed while columns are added and is switched back to AutoSize
            // at the end of the method.
            this.dgvMain.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            // The grid limits the sum of all FillWeight values to 65535. With the default of 100
            // per column, a few hundred day columns would exceed that, so every column gets weight
            // 1.
            foreach (DataGridViewColumn cthis in this.dgvMain.Columns)
            {
                cthis.FillWeight = 1F;
            }
            List<DataGridViewImageColumn> dayColumns = new List<DataGridViewImageColumn>();
            // Caps the span so the grid has at most 3651 day columns, however far apart the dates
            // are.
            if (iNumDays > 3650)
            {
                iNumDays = 3650;
            }
            for (i = 0; i < (iNumDays + 1); i++)
            {
                DateTime date = earlier.AddDays((double) i);
                DataGridViewImageColumn imgColDate = new DataGridViewImageColumn();
                imgColDate.HeaderText = date.ToString("MM/dd");
                imgColDate.Width = 50;
                imgColDate.FillWeight = 1F;
                // A null NullValue makes empty image cells show nothing instead of the grid's
                // missing-image placeholder.
                imgColDate.DefaultCellStyle.NullValue = null;
                // The column's date is kept in Tag; the icon loop uses a non-null Tag to tell day
                // columns from fixed ones.
                imgColDate.Tag = date;

                // Column shading passes schedule ID 0, so only the global dates or the weekend
                // fallback apply here; per-schedule days are greyed row by row further down.
                if (!this.IsExcluded(date, 0))
                {
                    imgColDate.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                }
                else
                {
                    imgColDate.DefaultCellStyle.BackColor = Color.Gray;
                }
                dayColumns.Add(imgColDate);
            }
            DataGridViewImageColumn[] imgCols = dayColumns.ToArray();
            this.dgvMain.Columns.AddRange(imgCols);
            foreach (CtlWorkOrderAssembliesChart.WorkOrderAssemblyRow assemblyRow in assemblyRows)
            {
                int iRowIndex = this.dgvMain.Rows.Add();
                // The offset is taken from earlier.Date, which matches the midnight dates behind
                // the headers. A start two days after the first column's day lands in column
                // iLastCommonCol + 2. For a MinValue start the offset is negative but unused,
                // because painting is skipped for such rows.
                TimeSpan startOffset = new TimeSpan(assemblyRow.StartDate.Ticks - earlier.Date.Ticks);
                int iDayDifference = startOffset.Days;
                Color assemblyColor = Color.Blue;
                DataGridViewRow gridRow = this.dgvMain.Rows[iRowIndex];
                // The sequence number is shown in brackets, so a name A with sequence 3 becomes "A
                // [3]".
                gridRow.Cells["dgcolName"].Value = assemblyRow.Name + " [" + assemblyRow.SequenceNumber + "]";
                gridRow.Cells["dgcolSchedule"].Value = assemblyRow.Schedule;
				gridRow.Cells["dgcolStartDate"].Value = (assemblyRow.StartDate == DateTime.MinValue) ? "" : assemblyRow.StartDate.ToShortDateString();
                gridRow.Cells["dgcolLeadTime"].Value = assemblyRow.LeadTime;
                gridRow.Cells["dgcolStatus"].Value = assemblyRow.Status.ToString();
                if (showAssemblyDescription)
                {
                    gridRow.Cells["dgcolDesc"].Value = assemblyRow.Description;
                }
                if (bChangeStartForm)
                {
                    gridRow.Cells["dgcolWorkOrderNum"].Value = assemblyRow.WorkOrderNum;
                    gridRow.Cells["dgcolSalesOrderNum"].Value = assemblyRow.SalesOrderNum;
                }
                // bHasColBeenSet tracks the ship icon and bHasRowBeenSet tracks the completion
                // icon; each is placed at most once per row.
                bool bHasColBeenSet = false;
                bool bHasRowBeenSet = false;

                for (int j = 0; j < this.dgvMain.Columns.Count; j++)
                {

                    object tag = this.dgvMain.Columns[j].Tag;

                    DateTime dt;


                    if (tag != null)
                    {
                        dt = ((DateTime)tag).Date;
                        // Because of the else, when the ship and completion dates share a day,
                        // that column shows only the ship icon. Day columns have distinct dates,
                        // so the completion icon then appears nowhere. The loop ends early once
                        // both icons are placed.
                        if (!bHasColBeenSet && dt == assemblyRow.PlanShipDate.Date && assemblyRow.PlanShipDate != DateTime.MinValue)
                        {
                            gridRow.Cells[j].Value = new Bitmap(Properties.Resources.XPViewShipping, 16, 16);
                            bHasColBeenSet = true;
                        }
                        else if (!bHasRowBeenSet && dt == assemblyRow.CompleteDate.Date && assemblyRow.CompleteDate != DateTime.MinValue)
                        {
                            gridRow.Cells[j].Value = new Bitmap(Properties.Resources.XPPurchasing, 16, 16);
                            bHasRowBeenSet = true;
                        }
                        if (bHasRowBeenSet && bHasColBeenSet)
                        {
                            break;
                        }

                    }
                }

                // Not-scheduled assemblies whose start is before today are drawn past due. Status
                // values outside the named cases, including numbers with no named member kept by
                // the cast in WorkOrderAssemblyRow, use the scheduled colour.
                switch (assemblyRow.Status)
                {
                    case AssemblyStatus.NotScheduled:
                        if (assemblyRow.StartDate < DateTime.Today)
                        {
                            assemblyColor = this.m_oColorPastDue;
                        }
                        else
                        {
                            assemblyColor = this.m_oColorScheduled;
                        }
                        break;

                    case AssemblyStatus.InProduction:
                        assemblyColor = this.m_oColorWIP;
                        break;

                    case AssemblyStatus.Complete:
                        assemblyColor = this.m_oColorComplete;
                        break;

                    default:
                        assemblyColor = this.m_oColorScheduled;
                        break;
                }
                // Rows without a start date get text and icons but no bar.
                if (assemblyRow.StartDate != DateTime.MinValue)
                {
                    int leadTimeCounter = 0;
                    // Walks calendar days from the start. Days excluded for this row's master
                    // schedule are greyed and not counted, and they keep being greyed after the
                    // lead time is used up. For example, a LeadTime of 3 starting on a Friday
                    // under the weekend fallback colours Friday, Monday and Tuesday and greys
                    // Saturday and Sunday.
                    for (int j = 0; j < (iNumDays + 1); j++)
                    {
                        DateTime dtCellDate = assemblyRow.StartDate.AddDays((double)j);
                        // Day j after this row's start, shifted by the row's offset from the first
                        // day column and by the number of fixed columns.
                        int iColIndex = iDayDifference + j + iLastCommonCol;
                        if (!IsExcluded(dtCellDate, assemblyRow.MasterScheduleID))
                        {
                            leadTimeCounter++;
                            
                            // A day is coloured only if it lies inside the grid, falls within the
                            // first LeadTime working days and, when there is a completion date, is
                            // not on its MM/dd header and is strictly before it. Counting only working
                            // days can run past the last column, so the column check keeps the
                            // index in range.
                            if ((this.dgvMain.Rows.Count > iRowIndex) && 
                                (gridRow.Cells.Count > iColIndex) && (leadTimeCounter <= assemblyRow.LeadTime) && 
                                ((assemblyRow.CompleteDate == DateTime.MinValue) ||
                                ((this.dgvMain.Columns[iColIndex].HeaderText != assemblyRow.CompleteDate.ToString("MM/dd")) && 
                                (dtCellDate < assemblyRow.CompleteDate))))
                            {
                                gridRow.Cells[iColIndex].Style.BackColor = assemblyColor;
                                gridRow.Cells[iColIndex].Style.SelectionBackColor = Color.Orange;
                            }
                        }
                        else if ((this.dgvMain.Rows.Count > iRowIndex) && (gridRow.Cells.Count > iColIndex))
                        {
                            gridRow.Cells[iColIndex].Style.BackColor = Color.Gray;
                        }
                    }
                }
            }

            this.dgvMain.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
        }

        /// <summary>
        /// Falls back to Saturday and Sunday only when both exclusion sources are null; once either
        /// is set, weekends count as working unless they are listed. Find returns DateTime.MinValue
        /// when nothing matches, which is what the comparison tests. Global dates match any
        /// schedule, and the per-schedule map is consulted only for IDs above 0, so column shading
        /// with ID 0 never uses it.
        /// </summary>
        private bool IsExcluded(DateTime Date, int masterScheduleID)
        {
            if (this.m_oExclusionDates != null || this.m_dcExclusionDatesToMasterSchedules != null)
            {
                bool isBlackedOut = false;
                if (this.m_oExclusionDates != null)
                {
                    isBlackedOut = this.m_oExclusionDates.Find((DateTime match) =>
                    {
                        return (Date.Date == match.Date);
                    }) != DateTime.MinValue;
                }

                if (!isBlackedOut && this.m_dcExclusionDatesToMasterSchedules != null && masterScheduleID > 0)
                {
                    if (this.m_dcExclusionDatesToMasterSchedules.ContainsKey(Date.Date))
                    {
                        isBlackedOut = this.m_dcExclusionDatesToMasterSchedules[Date.Date].Contains(masterScheduleID);
                    }
                }
                return isBlackedOut;
            }
            return ((Date.DayOfWeek == DayOfWeek.Saturday) || (Date.DayOfWeek == DayOfWeek.Sunday));
        }

        /// <summary>
        /// Disposes the designer's component container only on explicit disposal, then lets the
        /// base control finish.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a read-only grid without row headers that selects single cells, plus a
        /// table layout holding the colour legend and the two icon legends. The label colours set
        /// here are replaced by the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CtlWorkOrderAssembliesChart));
            this.dgvMain = new System.Windows.Forms.DataGridView();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.lblInProduction = new System.Windows.Forms.Label();
            this.lblCompleteColor = new System.Windows.Forms.Label();
            this.lblNotStarted = new System.Windows.Forms.Label();
            this.lblPastDue = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.SuspendLayout();
            // 
            // dgvMain
            // 
            this.dgvMain.AllowUserToAddRows = false;
            this.dgvMain.AllowUserToDeleteRows = false;
            this.dgvMain.AllowUserToResizeColumns = false;
            this.dgvMain.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dgvMain, "dgvMain");
            this.dgvMain.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMain.Name = "dgvMain";
            this.dgvMain.ReadOnly = true;
            this.dgvMain.RowHeadersVisible = false;
            this.dgvMain.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.lblInProduction, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblCompleteColor, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblNotStarted, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblPastDue, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.pictureBox1, 4, 0);
            this.tableLayoutPanel1.Controls.Add(this.pictureBox2, 6, 0);
            this.tableLayoutPanel1.Controls.Add(this.label6, 5, 0);
            this.tableLayoutPanel1.Controls.Add(this.label7, 7, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // lblInProduction
            // 
            this.lblInProduction.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(128)))), ((int)(((byte)(255)))));
            resources.ApplyResources(this.lblInProduction, "lblInProduction");
            this.lblInProduction.Name = "lblInProduction";
            // 
            // lblCompleteColor
            // 
            this.lblCompleteColor.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(128)))), ((int)(((byte)(255)))));
            resources.ApplyResources(this.lblCompleteColor, "lblCompleteColor");
            this.lblCompleteColor.Name = "lblCompleteColor";
            // 
            // lblNotStarted
            // 
            this.lblNotStarted.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(128)))), ((int)(((byte)(255)))));
            resources.ApplyResources(this.lblNotStarted, "lblNotStarted");
            this.lblNotStarted.Name = "lblNotStarted";
            // 
            // lblPastDue
            // 
            this.lblPastDue.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(128)))), ((int)(((byte)(255)))));
            resources.ApplyResources(this.lblPastDue, "lblPastDue");
            this.lblPastDue.Name = "lblPastDue";
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackgroundImage = global::ZALDETIA.TrackingShared.Properties.Resources.XPPurchasing;
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackgroundImage = global::ZALDETIA.TrackingShared.Properties.Resources.XPViewShipping;
            resources.ApplyResources(this.pictureBox2, "pictureBox2");
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.TabStop = false;
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // CtlWorkOrderAssembliesChart
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.dgvMain);
            this.Name = "CtlWorkOrderAssembliesChart";
            ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.ResumeLayout(false);

        }

        // Nested Types
        private class WorkOrderAssemblyRow
        {
            /// <summary>
            /// Holds one data-set row; MinValue dates and zero numbers stand for DBNull in the
            /// source.
            /// </summary>
            public DateTime StartDate;
            public int LeadTime;
            public TormeVex.Scheduling.AssemblyStatus Status;
            public string Name;
            public string Description;
            public string Schedule;
            public string SequenceNumber;
            public DateTime PlanShipDate;
            public DateTime CompleteDate;
            public string SalesOrderNum;
            public string WorkOrderNum;
            /// <summary>
            /// A value of 0 keeps per-schedule exclusions from applying to this row.
            /// </summary>
            public int MasterScheduleID;

            // Methods
            public WorkOrderAssemblyRow()
            {
            }

            /// <summary>
            /// Copies the values in order. Status goes through an int-to-enum cast, which keeps
            /// numbers that have no named member instead of rejecting them, so those rows reach the
            /// default branch of the colour switch. The catch assigns NotScheduled if the
            /// conversion throws.
            /// </summary>
            public WorkOrderAssemblyRow(DateTime dtStart, int iLeadTime, int iStatus, string sName, string description, string sSchedule, string sSequenceNumber, DateTime dtPlanShipDate, DateTime dtCompleteDate, string sSalesOrderNum, string sWorkOrderNum, int masterScheduleID)
            {
                this.StartDate = dtStart;
                this.LeadTime = iLeadTime;
                this.Name = sName;
                this.Description = description;
                this.Schedule = sSchedule;
                this.SequenceNumber = sSequenceNumber;
                this.PlanShipDate = dtPlanShipDate;
                this.CompleteDate = dtCompleteDate;
                this.SalesOrderNum = sSalesOrderNum;
                this.WorkOrderNum = sWorkOrderNum;
                this.MasterScheduleID = masterScheduleID;
                try
                {
                    this.Status = (AssemblyStatus)Convert.ToInt32(iStatus);
                }
                catch
                {
                    this.Status = AssemblyStatus.NotScheduled;
                }
            }
        }
    }
}
