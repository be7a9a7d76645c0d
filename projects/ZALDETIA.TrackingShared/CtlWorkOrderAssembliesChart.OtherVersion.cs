/*
 * A WinForms user control that shows a work order's assemblies as a day-by-day Gantt grid.
 * Initialize reads the first table of a DataSet into WorkOrderAssemblyRow objects and widens a
 * chart date range to cover every start, ship, completion and start-plus-lead-time date. It then
 * rebuilds the grid with fixed info columns followed by one image column per day. Each assembly
 * row gets shipping and completion icons placed by matching dates, and a bar colored by status
 * that counts only working days. IsExcluded decides which days are non-working, from weekends or
 * from the exclusion data stored by the five-argument Initialize overload.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex.Scheduling;
using System.Windows.Forms;
using System.Drawing;
using ZALDETIA.TrackingShared.Properties;

namespace ZALDETIA.TrackingShared
{
    /// <summary>
    /// <para>UserControl used to display production schedule charts for a work order.</para>
    /// </summary>
    public class CtlWorkOrderAssembliesChart : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Color used for Past Due start dates
        /// </summary>
        private Color m_oColorPastDue;
        /// <summary>
        /// Color used for Scheduled start dates
        /// </summary>
        private Color m_oColorScheduled;
        /// <summary>
        /// Color used for WIP start dates
        /// </summary>
        private Color m_oColorWIP;
        /// <summary>
        /// Color Used for Completed start dates
        /// </summary>
        private Color m_oColorComplete;
        /// <summary>
        /// Generic list of dates to exclude from production calendar processing
        /// </summary>
        private List<DateTime> m_oExclusionDates;

        /// <summary>
        /// Maps exclusion dates to the master schedules they apply to.
        /// </summary>
        private Dictionary<DateTime, List<int>> m_dcExclusionDatesToMasterSchedules;

        /// <summary>
        /// Provides more compact storage of work order assembly info for chart display purposes.
        /// </summary>
        private class WorkOrderAssemblyRow
        {
            /// <summary>
            /// StartDate stays DateTime.MinValue when the source value is null, and such rows get
            /// no bar. LeadTime is counted in working days when the bar is drawn, not in calendar
            /// days.
            /// </summary>
            public System.DateTime StartDate;
            public int LeadTime;
            public AssemblyStatus Status;
            public string Name;

            public string Description;
            public string Schedule;
            public string SequenceNumber;
            /// <summary>
            /// DateTime.MinValue in either date means the source value was null, so no icon is
            /// placed for it.
            /// </summary>
            public DateTime PlanShipDate;
            public DateTime CompleteDate;
            public string SalesOrderNum;
            public string WorkOrderNum;
            /// <summary>
            /// Zero when the source value is null, and IsExcluded then ignores the per-schedule
            /// exclusions for this row.
            /// </summary>
            public int MasterScheduleID;
            public WorkOrderAssemblyRow()
            {
            }
            /// <param name="dtStart">The Start Date of the assembly</param>
            /// <param name="iLeadTime">The number of days until we ship</param>
            /// <param name="iStatus">The Assembly's Status</param>
            /// <param name="sName">The Assembly's Hardware Name</param>
            /// <param name="sSchedule">The Assembly's Master Schedule</param>
            /// <param name="sSequenceNumber">The Assembly's Sequence Number</param>
            /// <param name="dtPlanShipDate">The Assembly's Plan Ship Date</param>
            /// <param name="dtCompleteDate">The Assembly's Date Completed</param>
            /// <param name="sSalesOrderNum">The Assemblies Sales Order Number</param>
            /// <param name="sWorkOrderNum">The Assemblies Work Order Number</param>
            public WorkOrderAssemblyRow(DateTime dtStart, int iLeadTime, int iStatus, string sName, string description, string sSchedule, string sSequenceNumber, DateTime dtPlanShipDate, DateTime dtCompleteDate, string sSalesOrderNum, string sWorkOrderNum, int masterScheduleID)
            {
                StartDate = dtStart;
                LeadTime = iLeadTime;
                Name = sName;
                Description = description;
                Schedule = sSchedule;
                SequenceNumber = sSequenceNumber;
                PlanShipDate = dtPlanShipDate;
                CompleteDate = dtCompleteDate;
                SalesOrderNum = sSalesOrderNum;
                WorkOrderNum = sWorkOrderNum;
                MasterScheduleID = masterScheduleID;
                try
                {
                    // The status integer is cast straight to the enum. The switch in Initialize
                    // paints any value without a matching case in the scheduled color, and the
                    // Status column shows the number.
                    Status = (AssemblyStatus)Convert.ToInt32(iStatus);
                }
                catch
                {
                    Status = AssemblyStatus.NotStarted;
                }

            }
        }
        public CtlWorkOrderAssembliesChart()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();
            // These four colors serve both as bar colors in Initialize and as legend swatch colors
            // below.
            m_oColorPastDue = Color.Red;
            m_oColorScheduled = Color.Blue;
            m_oColorWIP = Color.Yellow;
            m_oColorComplete = Color.Green;

            // The legend labels only exist after InitializeComponent runs, so this must come after
            // it; it replaces the single purple back color the designer gives all four.
            lblCompleteColor.BackColor = m_oColorComplete;
            lblPastDue.BackColor = m_oColorPastDue;
            lblInProduction.BackColor = m_oColorWIP;
            lblNotStarted.BackColor = m_oColorScheduled;
            lblNotStarted.ForeColor = Color.White;         
        }

        /// <summary>
        /// Initializes the chart using the given exclusion dates.
        /// </summary>
        public void Initialize(DataSet dsWorkOrderAssemblyData, List<DateTime> oExclusionDates, Dictionary<DateTime, List<int>> masterScheduleExclusionDates, bool bChangeStartForm, bool showAssemblyDescription)
        {
            // Both fields keep their values after this call, so a later call to the three-argument
            // overload still uses these exclusions.
            m_oExclusionDates = oExclusionDates;
            m_dcExclusionDatesToMasterSchedules = masterScheduleExclusionDates;
            Initialize(dsWorkOrderAssemblyData, bChangeStartForm, showAssemblyDescription);
        }

        /// <summary>
        /// Initializes a grid-like display containing all GANT items for a dataset 
        /// of data for a single order
        /// </summary>
        /// <param name="dsWorkOrderAssemblyData">A DataSet containing information for work order assemblies</param>
        public void Initialize(DataSet dsWorkOrderAssemblyData, bool bChangeStartForm, bool showAssemblyDescription)
        {

            // The bounds start inverted so that the first real date narrows each one. With no rows
            // or no dates, the range stays inverted, iChartLength comes out negative, and no day
            // columns are added.
            System.DateTime dtChartStartDate = DateTime.MaxValue; 
            System.DateTime dtChartEndDate = DateTime.MinValue;
            DataTable dtblWorkOrderAssemblies = dsWorkOrderAssemblyData.Tables[0];
            List<WorkOrderAssemblyRow> arrRows = new List<WorkOrderAssemblyRow>();
            // These two are declared outside the row loop, so a row whose number is null keeps the
            // value read from an earlier row.
            string sSalesOrderNum = "";
            string sWorkOrderNum = "";

            // Populate the holding array and determine the chart bounds
            foreach (DataRow drRow in dtblWorkOrderAssemblies.Rows)
            {
                System.DateTime dtStart = DateTime.MinValue;
                int iLeadTime = 0;
                int iStatus = 0;
                string sName = "";
                string sDescription = "";
                string sSchedule = "";
                string sSequenceNumber = "";
                System.DateTime dtPlanShipDate = DateTime.MinValue;
                System.DateTime dtCompleteDate = DateTime.MinValue;
                int masterScheduleID = 0;

                // Each named column must exist in the table, or the DataRow indexer throws. A null
                // value leaves the default set just above.
                if (drRow["StartDate"] != DBNull.Value)
                {
                    dtStart = System.Convert.ToDateTime(drRow["StartDate"]);
                }
                if (drRow["LeadTime"] != DBNull.Value)
                {
                    iLeadTime = System.Convert.ToInt32(drRow["LeadTime"]);
                }
                if (drRow["Status"] != DBNull.Value)
                {
                    iStatus = System.Convert.ToInt32(drRow["Status"]);
                }
                if (drRow["Name"] != DBNull.Value)
                {
                    sName = drRow["Name"].ToString();
                }
                if (drRow["Description"] != DBNull.Value)
                {
                    sDescription = drRow["Description"].ToString();
                }
                if (drRow["ScheduleName"] != DBNull.Value)
                {
                    sSchedule = drRow["ScheduleName"].ToString();
                }
                if (drRow["SequenceNumber"] != DBNull.Value)
                {
                    sSequenceNumber = drRow["SequenceNumber"].ToString();
                }
                if (drRow["PlanShipDate"] != DBNull.Value)
                {
                    dtPlanShipDate = System.Convert.ToDateTime(drRow["PlanShipDate"]);
                }
                if (drRow["DateCompleted"] != DBNull.Value)
                {
                    dtCompleteDate = System.Convert.ToDateTime(drRow["DateCompleted"]);
                }
                if (drRow["SalesOrderNumber"] != DBNull.Value)
                {
                    sSalesOrderNum = System.Convert.ToString(drRow["SalesOrderNumber"]);
                }
                if (drRow["WorkOrderNumber"] != DBNull.Value)
                {
                    sWorkOrderNum = System.Convert.ToString(drRow["WorkOrderNumber"]);
                }
                if (drRow["MasterScheduleID"] != DBNull.Value)
                {
                    masterScheduleID = Convert.ToInt32(drRow["MasterScheduleID"]);
                }
                arrRows.Add(new WorkOrderAssemblyRow(dtStart, iLeadTime, iStatus, sName, sDescription, sSchedule, sSequenceNumber, dtPlanShipDate, dtCompleteDate, sSalesOrderNum, sWorkOrderNum, masterScheduleID));

                // Resize our start/end dates as necessary
                if (dtStart != DateTime.MinValue && dtStart < dtChartStartDate)
                {
                    dtChartStartDate = dtStart;
                }
                if (dtCompleteDate != DateTime.MinValue && dtCompleteDate < dtChartStartDate)
                {
                    dtChartStartDate = dtCompleteDate;
                }
                if (dtPlanShipDate != DateTime.MinValue && dtPlanShipDate < dtChartStartDate)
                {
                    dtChartStartDate = dtPlanShipDate;
                }
                // The plan ship date and the completion date extend the end only when they fall at
                // least one whole day after the row's start. TimeSpan.Days truncates, so a date a
                // few hours later does not count.
                if (dtPlanShipDate != DateTime.MinValue && dtPlanShipDate > dtChartEndDate)
                {
                    System.TimeSpan ts = dtPlanShipDate.Subtract(dtStart);
                    if (ts.Days > 0)
                    {
                        dtChartEndDate = dtPlanShipDate;
                    }
                }
                if (dtCompleteDate != DateTime.MinValue && dtCompleteDate > dtChartEndDate)
                {
                    if (dtCompleteDate.Subtract(dtStart).Days > 0)
                    {
                        dtChartEndDate = dtCompleteDate;
                    }
                }
                // The start plus the lead time in calendar days also extends the end. The bar
                // itself later counts working days, so it can run past this point and be cut off
                // by the column bounds check.
                if (dtStart != DateTime.MinValue && dtStart.AddDays(iLeadTime) > dtChartEndDate)
                {
                    dtChartEndDate = dtStart.AddDays(iLeadTime);
                }

            }
            // Generate the chart columns and rows
            System.TimeSpan tsForDetermineChartWidth = new System.TimeSpan(dtChartEndDate.Ticks - dtChartStartDate.Ticks);
            int iChartLength = 0;
            // The span is rounded up to whole days. For example, 3/1 00:00 to 3/4 12:00 is 3.5
            // days, which gives Days 3, so iChartLength is 4 and the loop below creates 5 day
            // columns.
            if (tsForDetermineChartWidth.TotalDays == tsForDetermineChartWidth.Days)
            {
                iChartLength = tsForDetermineChartWidth.Days;
            }
            else
            {
                iChartLength = tsForDetermineChartWidth.Days + 1;
            }
            // Make the column name/status bars
            dgvMain.Columns.Clear();
            // Info columns come first. Description and the two order-number columns appear only
            // when their flags are set, so the number of info columns varies between 5 and 8.
            dgvMain.Columns.Add("dgcolName", "Name");
            if (showAssemblyDescription)
            {
                dgvMain.Columns.Add("dgcolDesc", "Description");
                dgvMain.Columns["dgcolDesc"].Width = 80;
                dgvMain.Columns["dgcolDesc"].Resizable = DataGridViewTriState.True;
            }
            dgvMain.Columns.Add("dgcolSchedule", "Schedule");
            if (bChangeStartForm)
            {
                dgvMain.Columns.Add("dgcolWorkOrderNum", "Work Order #");
                dgvMain.Columns.Add("dgcolSalesOrderNum", "Sales Order #");
                dgvMain.Columns["dgcolWorkOrderNum"].Width = 80;
                dgvMain.Columns["dgcolSalesOrderNum"].Width = 80;
                dgvMain.Columns["dgcolWorkOrderNum"].Resizable = DataGridViewTriState.True;
                dgvMain.Columns["dgcolSalesOrderNum"].Resizable = DataGridViewTriState.True;
            }
            dgvMain.Columns.Add("dgcolStartDate", "Start Date");
            dgvMain.Columns.Add("dgcolLeadTime", "Lead Time");
            dgvMain.Columns.Add("dgcolStatus", "Status");

            dgvMain.Columns["dgcolName"].Width = 80;
            dgvMain.Columns["dgcolSchedule"].Width = 80;
            dgvMain.Columns["dgcolStatus"].Width = 80;
            dgvMain.Columns["dgcolStartDate"].Width = 80;
            dgvMain.Columns["dgcolLeadTime"].Width = 80;

            dgvMain.Columns["dgcolName"].Resizable = DataGridViewTriState.True;
            dgvMain.Columns["dgcolSchedule"].Resizable = DataGridViewTriState.True;
            dgvMain.Columns["dgcolStatus"].Resizable = DataGridViewTriState.True;
            dgvMain.Columns["dgcolStartDate"].Resizable = DataGridViewTriState.True;
            dgvMain.Columns["dgcolLeadTime"].Resizable = DataGridViewTriState.True;

            // Store this off so we can freeze columns 
            int iColCount = dgvMain.Columns.Count;
            // In a DataGridView, freezing the last info column also freezes all columns to its
            // left, so they stay visible while the day columns scroll. iColCount is also the index
            // of the first day column.
            dgvMain.Columns[iColCount - 1].Frozen = true;

            // Make the date bars
            
            for (int idx = 0; idx < (iChartLength+1); idx++)
            {
                // Headers carry only month and day, and the row code finds icon columns by
                // comparing this text. A chart that spans more than a year can therefore show the
                // same header twice.
                System.DateTime dtDateForCol = dtChartStartDate.AddDays(idx);
                string sDate = (dtChartStartDate.AddDays(idx).ToString("MM/dd"));
                DataGridViewImageColumn dgvImageCol = new DataGridViewImageColumn();
                dgvImageCol.HeaderText = sDate;
                int iCol = dgvMain.Columns.Add(dgvImageCol);
                dgvMain.Columns[iCol].DefaultCellStyle.NullValue = null;
                dgvMain.Columns[iCol].Width = System.Convert.ToInt32(50);
                // Passing master schedule 0 applies only the weekend rule or the shared exclusion
                // list, so per-schedule dates never gray out a whole column.
                if (!IsExcluded(dtDateForCol, 0))
                {
                    dgvMain.Columns[iCol].DefaultCellStyle.BackColor = System.Drawing.SystemColors.ButtonFace;
                }
                else
                {
                    dgvMain.Columns[iCol].DefaultCellStyle.BackColor = System.Drawing.Color.Gray;
                }
                // The break comes after the column is added, so at most 502 day columns exist
                // (indexes 0 through 501).
                if (idx > 500)
                {
                    break;
                }
            }
            // Add each assembly row 
            foreach (WorkOrderAssemblyRow worow in arrRows)
            {
                int iRow = dgvMain.Rows.Add();
                // Subtracting from the chart start's midnight gives the row's whole-day offset.
                // For example, chart start 3/1 08:00 and row start 3/3 10:00 give Days 2, so the
                // bar begins at day column 2.
                System.TimeSpan tsCalShift = new System.TimeSpan(worow.StartDate.Ticks - dtChartStartDate.Date.Ticks);
                int iCalShift = tsCalShift.Days;

                Color colorDomain =  Color.Blue;
                // The name cell combines the name with the sequence number in brackets, for
                // example "A1 [3]".
                dgvMain.Rows[iRow].Cells["dgcolName"].Value = worow.Name + " [" + worow.SequenceNumber + "]";
                dgvMain.Rows[iRow].Cells["dgcolSchedule"].Value = worow.Schedule;
                dgvMain.Rows[iRow].Cells["dgcolStartDate"].Value = worow.StartDate == DateTime.MinValue ? "" : worow.StartDate.ToShortDateString();
                
                dgvMain.Rows[iRow].Cells["dgcolLeadTime"].Value = worow.LeadTime;
                dgvMain.Rows[iRow].Cells["dgcolStatus"].Value = worow.Status.ToString();

                if (showAssemblyDescription)
                {
                    dgvMain.Rows[iRow].Cells["dgcolDesc"].Value = worow.Description;
                }
                if (bChangeStartForm)
                {
                    dgvMain.Rows[iRow].Cells["dgcolWorkOrderNum"].Value = worow.WorkOrderNum;
                    dgvMain.Rows[iRow].Cells["dgcolSalesOrderNum"].Value = worow.SalesOrderNum;
                }

                // The loop compares these strings with every column header. Info headers such as
                // "Name" never match, so icons land only in day columns.
                string sPlanShipDate = worow.PlanShipDate.ToString("MM/dd");
                string sCompleteDate = worow.CompleteDate.ToString("MM/dd");

                for (int idx = 0; idx < dgvMain.Columns.Count; idx++)
                {
                    string sColDate = dgvMain.Columns[idx].HeaderText;
                    
                    // When the ship and completion dates share a column, the shipping icon wins
                    // because of the else branch.
                    if (sColDate == sPlanShipDate && worow.PlanShipDate != DateTime.MinValue)
                    {
                        dgvMain.Rows[iRow].Cells[idx].Value = new Bitmap(Resources.XPViewShipping, 16, 16);
                    }
                    else if (sColDate == sCompleteDate && worow.CompleteDate != DateTime.MinValue)
                    {
                        dgvMain.Rows[iRow].Cells[idx].Value = new Bitmap(Resources.XPPurchasing, 16, 16);
                    }
                }
                // Determine domain color
                switch (worow.Status)
                {
                    // A not-started row is past due once its start is before today. A MinValue
                    // start also counts as past due.
                    case AssemblyStatus.NotStarted:
                        if (worow.StartDate < DateTime.Today)
                        {
                            colorDomain = m_oColorPastDue;
                        }
                        else
                        {
                            colorDomain = m_oColorScheduled;
                        }
                        break;

                    case AssemblyStatus.Wip:
                        colorDomain = m_oColorWIP;
                        break;

                    case AssemblyStatus.Completed:
                        colorDomain = m_oColorComplete;
                        break;

                    default:
                        colorDomain = m_oColorScheduled;
                        break;
                }
                // Draw it - start at the beginning + calshift - to make it a lead time duration, put in a decrement on the lead time. 
                if (worow.StartDate != DateTime.MinValue)
                {
                    // Starting at the row's own start date, the loop walks iChartLength + 1
                    // calendar days and maps each one to a column by the calendar shift plus the
                    // info column count.
                    int iCounter = 0;
                    for (int idx = 0; idx < iChartLength + 1; idx++)
                    {
                        System.DateTime date = worow.StartDate.AddDays(idx);
                        // Skip over the calendar shift for this item 
                        int iColumn = iCalShift + idx + iColCount;
                        // Only working days advance iCounter, so excluded days stretch the bar
                        // without using up lead time.
                        if (!IsExcluded(date, worow.MasterScheduleID))
                        {
                            //Counts how many days from the start, to make the lead time duration 
                            iCounter++;
                            // This bounds check drops days beyond the last day column, which
                            // happens when a bar runs past the chart end or past the 502-column
                            // cap.
                            if ((dgvMain.Rows.Count > iRow) && (dgvMain.Rows[iRow].Cells.Count > iColumn))
                            {
                                // A working day is colored while iCounter is within the lead time,
                                // the day is earlier than the completion date, and the column is
                                // not the completion column. Example with weekends excluded: a
                                // Friday start with lead time 2 colors Friday, grays Saturday and
                                // Sunday, colors Monday, and stops coloring from Tuesday.
                                if (iCounter <= worow.LeadTime
                                    && dgvMain.Columns[iColumn].HeaderText != worow.CompleteDate.ToString("MM/dd")
                                    && date < worow.CompleteDate)
                                {
                                    dgvMain.Rows[iRow].Cells[iColumn].Style.BackColor = colorDomain;
                                    dgvMain.Rows[iRow].Cells[iColumn].Style.SelectionBackColor = Color.Orange;
                                }
                            }
                        }
                        else
                        {
                            // Excluded days are grayed across the whole walk, even beyond the lead
                            // time, using the row's own master schedule.
                            if (dgvMain.Rows.Count > iRow && dgvMain.Rows[iRow].Cells.Count > iColumn)
                            {
                                dgvMain.Rows[iRow].Cells[iColumn].Style.BackColor = Color.Gray;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Determines if Date sent in is an exclusion date
        /// </summary>
        /// <param name="Date">Date to check for production exclusion.</param>
        /// <returns>TRUE if date is an exclusion date, FALSE if it isn't or no exclusion Date list was sent in originally</returns>
        private bool IsExcluded(DateTime Date, int masterScheduleID)
        {
            // If there is a list of exclusion dates use that, 
            // otherwise  default to Weekends (Saturday/Sunday)
            if (m_oExclusionDates == null && m_dcExclusionDatesToMasterSchedules == null)
            {
                // The weekend rule applies only when both exclusion sources are null. Once either
                // source is set, weekends count as working days unless they are listed.
                return ((Date.DayOfWeek == DayOfWeek.Saturday) || (Date.DayOfWeek == DayOfWeek.Sunday));
            }
            else
            {
                bool bExcluded = false;
                if(m_oExclusionDates != null)
                {
                    // List<DateTime>.Find returns default(DateTime), which is MinValue, when
                    // nothing matches, so a non-MinValue result means the date part was listed.
                    bExcluded = m_oExclusionDates.Find((match) => Date.Date == match.Date) != DateTime.MinValue;
                }

                // Per-schedule dates apply only for a positive schedule ID. The lookup uses the
                // date's midnight value, so dictionary keys must carry no time of day to match.
                if (!bExcluded && m_dcExclusionDatesToMasterSchedules != null && masterScheduleID > 0)
                {
                    if (m_dcExclusionDatesToMasterSchedules.ContainsKey(Date.Date))
                    {
                        bExcluded = m_dcExclusionDatesToMasterSchedules[Date.Date].Contains(masterScheduleID);
                    }
                }

                return bExcluded;
            }
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.DataGridView dgvMain;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label lblPastDue;
        private System.Windows.Forms.Label lblInProduction;
        private System.Windows.Forms.Label lblCompleteColor;
        private System.Windows.Forms.Label lblNotStarted;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on an explicit Dispose call, not during
            // finalization; the base class then releases the control itself.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support.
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
            this.lblInProduction.BackColor = System.Drawing.Color.FromArgb(128, 128, 255);
            resources.ApplyResources(this.lblInProduction, "lblInProduction");
            this.lblInProduction.Name = "lblInProduction";
            // 
            // lblCompleteColor
            // 
            this.lblCompleteColor.BackColor = System.Drawing.Color.FromArgb(128, 128, 255);
            resources.ApplyResources(this.lblCompleteColor, "lblCompleteColor");
            this.lblCompleteColor.Name = "lblCompleteColor";
            // 
            // lblNotStarted
            // 
            this.lblNotStarted.BackColor = System.Drawing.Color.FromArgb(128, 128, 255);
            resources.ApplyResources(this.lblNotStarted, "lblNotStarted");
            this.lblNotStarted.Name = "lblNotStarted";
            // 
            // lblPastDue
            // 
            this.lblPastDue.BackColor = System.Drawing.Color.FromArgb(128, 128, 255);
            resources.ApplyResources(this.lblPastDue, "lblPastDue");
            this.lblPastDue.Name = "lblPastDue";
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackgroundImage = Resources.XPPurchasing;
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackgroundImage = Resources.XPViewShipping;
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
    }
}
