/*
 * Shows the master schedules of the selected items on a month calendar and reports work-center
 * capacity for whichever schedule or day/shift slot the user picks. Initialize wires the calendar
 * and list events, stores the data-access objects and selected items, then calls LoadData and
 * LoadShiftsIntoCalender in that order, because painting reads m_alMasterScheduleDataList, which
 * LoadData builds. LoadData works back from the completion date by each schedule's lead time in
 * work days to place the schedule on the first shift of its start day. Clicking a day or shift
 * fills listDates, and selecting an entry raises ScheduleSelected; an empty slot raises it with
 * capacity-only data instead. Dropping onto a calendar cell moves a schedule to the target day and
 * shift, while changing the completion date or the month rebuilds the calendar and clears the
 * list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Modeling
{
    using Shift = ZALDETIA.WinControls.Component.Shift;
    /// <summary>
    /// Calendar-plus-list control; callers must run Initialize before any event can reach the
    /// handlers, since they rely on the data-access fields and the schedule list set there.
    /// </summary>
    public class ModelCalenderControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Set only while ScheduleSelected runs from a list selection, so selection changes made by
        /// that handler are ignored instead of re-entering it.
        /// </summary>
        bool bLoading = false;
        /// <summary>
        /// One entry per master schedule of the selected items, rebuilt by LoadData and edited in
        /// place by ChangeShift; it stays null until LoadData has run once.
        /// </summary>
        List<MasterScheduleData> m_alMasterScheduleDataList;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboType;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Panel panel7;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.DateTimePicker dtCompletionDate;
        private System.Windows.Forms.ListView listDates;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private ZALDETIA.WinControls.MyMonthCalendar myMonthCalendar1;
        BaseDataAccess m_oDA;
        ModelDataAccess m_oModelDataAccess;
        /// <summary>
        /// Only the SequenceID of each entry is used, as the ID list passed to the data-access
        /// queries.
        /// </summary>
        List<IViewTag> m_alSelectedItems;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Button ButBack;
        private System.Windows.Forms.Button butForward;

        public ModelCalenderControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Assigning dtCompletionDate.Value raises ValueChanged when the value differs, and that
        /// handler itself reloads data, so the fields must be stored before it. Handlers are
        /// attached on every call, so calling this twice makes each event fire its handler twice.
        /// </summary>
        public void Initialize(BaseDataAccess oDA, ModelDataAccess oModelDataAccess, DateTime CompletionDate, List<IViewTag> SelectedItems)
        {
            myMonthCalendar1.DateShiftClicked += new ShiftMouseEventHandler(myMonthCalendar1_DateShiftClicked);
            myMonthCalendar1.DateClicked += new EventHandler(myMonthCalendar1_DateClicked);
            myMonthCalendar1.CellDragDrop += new DragEventHandler(ChangeShift);

            listDates.MouseDown += new MouseEventHandler(ModelCalenderControl_MouseDown);
            listDates.DragDrop += new DragEventHandler(listDates_DragDrop);
            listDates.Leave += new EventHandler(listDates_Leave);
            listDates.DragEnter += new DragEventHandler(listDates_DragEnter);
            listDates.ItemDrag += new ItemDragEventHandler(listDates_ItemDrag);

            m_oDA = oDA;
            m_oModelDataAccess = oModelDataAccess;
            m_alSelectedItems = SelectedItems;
            myMonthCalendar1.CurrentMonth = CompletionDate;
            // Must be set before LoadData, because CalculatedateStartDate counts from this
            // picker's value.
            dtCompletionDate.Value = CompletionDate;
            
            LoadData();
            LoadShiftsIntoCalender();
        }

        private void listDates_DragDrop(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(typeof(MasterDropData)))
            {
                MasterDropData oDropData = (MasterDropData)e.Data.GetData(typeof(MasterDropData));
            }
        }

        private void ModelCalenderControl_MouseDown(object sender, MouseEventArgs e)
        {
            object o = sender;
            ListView oListView = listDates;
        }

        private void listDates_Leave(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// Only MasterDropData payloads get the Move effect; any other drag keeps the default None,
        /// so the list refuses the drop.
        /// </summary>
        private void listDates_DragEnter(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(typeof(MasterDropData)))
            {
                e.Effect = DragDropEffects.Move;
            }
        }

        /// <summary>
        /// Starts a drag only for a single selected row, carrying just that schedule's ScheduleID
        /// as the drag data.
        /// </summary>
        private void listDates_ItemDrag(object sender, ItemDragEventArgs e)
        {
            if (listDates.SelectedItems.Count == 1)
            {
                MasterScheduleData oMasterData = (MasterScheduleData)listDates.SelectedItems[0].Tag;
                listDates.DoDragDrop(oMasterData.ScheduleID, DragDropEffects.Move);
            }
        }

        /// <summary>
        /// Returns the schedules shown in the list right now, in list order, not the whole loaded
        /// set.
        /// </summary>
        public List<MasterScheduleData> GetScheduleData()
        {
            List<MasterScheduleData> list = new List<MasterScheduleData>();
            foreach (ListViewItem oItem in listDates.Items)
            {
                list.Add((MasterScheduleData)oItem.Tag);
            }
            return list;
        }

        /// <summary>
        /// Rebuilds every day cell's shifts from the data-access shifts for that date. Each shift
        /// is coloured by its position in the day and marked with the icon when a loaded schedule
        /// starts that day on that shift instance. Example: a day with three shifts gets LightBlue,
        /// LightGreen and Green; a seventh shift or later gets Azure.
        /// </summary>
        void LoadShiftsIntoCalender()
        {
            foreach (Cell oCell in myMonthCalendar1.Days)
            {
                oCell.Shifts.Clear();
                List<ShiftInstanceData> shifts = GetShifts(oCell.CellDate);
                int count = 0;
                foreach (ShiftInstanceData si in shifts)
                {
                    Shift shift = new Shift();
                    shift.ShiftID = si.ShiftID;
                    shift.ShiftInstanceID = si.ShiftInstanceID;
                    shift.Name = si.Name;
                    shift.ShiftIcon = null;
                    foreach (MasterScheduleData m in m_alMasterScheduleDataList)
                    {
                        // Comparing the short date strings matches on calendar day alone, so the
                        // time part of StartDate or CellDate does not affect the match.
                        if (m.StartDate.ToShortDateString() == oCell.CellDate.ToShortDateString()
                            && m.ShiftInstanceData.ShiftInstanceID == si.ShiftInstanceID)
                        {
                            // The marker icon is created once and shared by every marked shift,
                            // so calendar reloads do not create further unmanaged icon handles.
                            shift.ShiftIcon = GetMarkIcon();
                            break;
                        }
                    }

                    switch (count)
                    {
                        case 0:
                            shift.ShiftColor = Color.LightBlue;
                            break;
                        case 1:
                            shift.ShiftColor = Color.LightGreen;
                            break;
                        case 2:
                            shift.ShiftColor = Color.Green;
                            break;
                        case 3:
                            shift.ShiftColor = Color.Yellow;
                            break;
                        case 4:
                            shift.ShiftColor = Color.Blue;
                            break;
                        case 5:
                            shift.ShiftColor = Color.Aqua;
                            break;
                        default:
                            shift.ShiftColor = Color.Azure;
                            break;
                    }


                    oCell.Shifts.Add(shift);
                    count++;
                }
            }
            ((Control)myMonthCalendar1).Refresh();
        }

        /// <summary>
        /// Created lazily by GetMarkIcon and then reused for every marked shift.
        /// </summary>
        private Icon m_oMarkIcon;

        /// <summary>
        /// Builds the icon from the first image in imageList1 on the first call; later calls return
        /// the cached icon.
        /// </summary>
        private Icon GetMarkIcon()
        {
            if (m_oMarkIcon == null)
            {
                using (Image oImage = imageList1.Images[0])
                using (Bitmap myBitmap = new Bitmap(oImage))
                {
                    m_oMarkIcon = Icon.FromHandle(myBitmap.GetHicon());
                }
            }
            return m_oMarkIcon;
        }

        /// <summary>
        /// Fetches the master schedules for the selected items' SequenceIDs and replaces the whole
        /// schedule list. For each schedule it computes the start date from its lead time and loads
        /// work-center data for the first shift of that day.
        /// </summary>
        void LoadData()
        {
            List<int> lstIds = new List<int>();
            for (int i = 0; i < m_alSelectedItems.Count; i++)
            {
                IViewTag pVTag = m_alSelectedItems[i];
                lstIds.Add(pVTag.SequenceID);
            }
            MasterScheduleList list = m_oModelDataAccess.GetMasterScheduleForAssemblies(lstIds);
            m_alMasterScheduleDataList = new List<MasterScheduleData>();
            foreach (MasterSchedule s in list)
            {
                DateTime oStartDate = CalculatedateStartDate(s.LeadTime);
                MasterScheduleData data = new MasterScheduleData();
                data.Name = s.Name;
                data.ScheduleID = s.ScheduleID;
                data.LeadTime = s.LeadTime;
                data.StartDate = oStartDate;
                // New schedules always start on the first shift of their start day; a day with no
                // shifts yields an empty ShiftInstanceData.
                ShiftInstanceData si = GetFirstShift(oStartDate);
                LoadScheduleData(data, si);
                m_alMasterScheduleDataList.Add(data);

            }
        }

        private void InitializeComponent()
        {
            ZALDETIA.WinControls.Component.CellFormat cellFormat1 = new ZALDETIA.WinControls.Component.CellFormat();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ModelCalenderControl));
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel7 = new System.Windows.Forms.Panel();
            this.listDates = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.panel6 = new System.Windows.Forms.Panel();
            this.label3 = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.myMonthCalendar1 = new ZALDETIA.WinControls.MyMonthCalendar();
            this.panel4 = new System.Windows.Forms.Panel();
            this.butForward = new System.Windows.Forms.Button();
            this.ButBack = new System.Windows.Forms.Button();
            this.panel5 = new System.Windows.Forms.Panel();
            this.dtCompletionDate = new System.Windows.Forms.DateTimePicker();
            this.label4 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.comboType = new System.Windows.Forms.ComboBox();
            this.imageList1 = new System.Windows.Forms.ImageList();
            this.panel1.SuspendLayout();
            this.panel7.SuspendLayout();
            this.panel6.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel4.SuspendLayout();
            this.panel5.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panel7);
            this.panel1.Controls.Add(this.panel6);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 408);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(488, 144);
            this.panel1.TabIndex = 0;
            // 
            // panel7
            // 
            this.panel7.Controls.Add(this.listDates);
            this.panel7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel7.Location = new System.Drawing.Point(0, 24);
            this.panel7.Name = "panel7";
            this.panel7.Size = new System.Drawing.Size(488, 120);
            this.panel7.TabIndex = 1;
            // 
            // listDates
            // 
            this.listDates.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3});
            this.listDates.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listDates.FullRowSelect = true;
            this.listDates.HideSelection = false;
            this.listDates.Location = new System.Drawing.Point(0, 0);
            this.listDates.MultiSelect = false;
            this.listDates.Name = "listDates";
            this.listDates.Size = new System.Drawing.Size(488, 120);
            this.listDates.TabIndex = 1;
            this.listDates.UseCompatibleStateImageBehavior = false;
            this.listDates.View = System.Windows.Forms.View.Details;
            this.listDates.SelectedIndexChanged += new System.EventHandler(this.listDates_SelectedIndexChanged);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Date";
            this.columnHeader1.Width = 107;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Schedule";
            this.columnHeader2.Width = 186;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Shift";
            this.columnHeader3.Width = 120;
            // 
            // panel6
            // 
            this.panel6.Controls.Add(this.label3);
            this.panel6.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel6.Location = new System.Drawing.Point(0, 0);
            this.panel6.Name = "panel6";
            this.panel6.Size = new System.Drawing.Size(488, 24);
            this.panel6.TabIndex = 0;
            // 
            // label3
            // 
            this.label3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(488, 24);
            this.label3.TabIndex = 0;
            this.label3.Text = "Schedules";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitter1.Location = new System.Drawing.Point(0, 400);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(488, 8);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel3);
            this.panel2.Controls.Add(this.panel4);
            this.panel2.Controls.Add(this.panel5);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(488, 400);
            this.panel2.TabIndex = 2;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.myMonthCalendar1);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(0, 64);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(488, 296);
            this.panel3.TabIndex = 5;
            // 
            // myMonthCalendar1
            // 
            this.myMonthCalendar1.AllowDrop = true;
            cellFormat1.BorderColor = System.Drawing.Color.Blue;
            cellFormat1.FloatingHolidayBackColor = System.Drawing.Color.LightGreen;
            cellFormat1.FloatingHolidayForeColor = System.Drawing.Color.Teal;
            cellFormat1.Font = new System.Drawing.Font("Tahoma", 8.5F);
            cellFormat1.HolidayBackColor = System.Drawing.Color.LightSalmon;
            cellFormat1.HolidayForeColor = System.Drawing.Color.Red;
            cellFormat1.NoActiveBackColor = System.Drawing.Color.LightGray;
            cellFormat1.NoActiveForeColor = System.Drawing.Color.WhiteSmoke;
            cellFormat1.SelectionBackColor = System.Drawing.Color.CadetBlue;
            cellFormat1.SelectionForeColor = System.Drawing.Color.White;
            cellFormat1.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            cellFormat1.TitleBackColor = System.Drawing.Color.Gray;
            cellFormat1.TitleFont = new System.Drawing.Font("Tahoma", 8.5F, System.Drawing.FontStyle.Bold);
            cellFormat1.TitleForeColor = System.Drawing.Color.WhiteSmoke;
            cellFormat1.WeekendBackColor = System.Drawing.Color.AliceBlue;
            cellFormat1.WeekendForeColor = System.Drawing.Color.Red;
            cellFormat1.WorkDayBackColor = System.Drawing.Color.WhiteSmoke;
            cellFormat1.WorkDayForeColor = System.Drawing.Color.Black;
            this.myMonthCalendar1.CalendarStyle = cellFormat1;
            this.myMonthCalendar1.CurrentMonth = new System.DateTime(2004, 3, 4, 0, 0, 0, 0);
            this.myMonthCalendar1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.myMonthCalendar1.GridColor = System.Drawing.Color.White;
            this.myMonthCalendar1.Location = new System.Drawing.Point(0, 0);
            this.myMonthCalendar1.Name = "myMonthCalendar1";
            this.myMonthCalendar1.Size = new System.Drawing.Size(488, 296);
            this.myMonthCalendar1.TabIndex = 0;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.butForward);
            this.panel4.Controls.Add(this.ButBack);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel4.Location = new System.Drawing.Point(0, 360);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(488, 40);
            this.panel4.TabIndex = 3;
            // 
            // butForward
            // 
            this.butForward.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.butForward.Image = ((System.Drawing.Image)(resources.GetObject("butForward.Image")));
            this.butForward.Location = new System.Drawing.Point(448, 8);
            this.butForward.Name = "butForward";
            this.butForward.Size = new System.Drawing.Size(32, 24);
            this.butForward.TabIndex = 1;
            this.butForward.Click += new System.EventHandler(this.butForward_Click);
            // 
            // ButBack
            // 
            this.ButBack.Image = ((System.Drawing.Image)(resources.GetObject("ButBack.Image")));
            this.ButBack.Location = new System.Drawing.Point(8, 8);
            this.ButBack.Name = "ButBack";
            this.ButBack.Size = new System.Drawing.Size(32, 24);
            this.ButBack.TabIndex = 0;
            this.ButBack.Click += new System.EventHandler(this.ButBack_Click);
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.dtCompletionDate);
            this.panel5.Controls.Add(this.label4);
            this.panel5.Controls.Add(this.label1);
            this.panel5.Controls.Add(this.comboType);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel5.Location = new System.Drawing.Point(0, 0);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(488, 64);
            this.panel5.TabIndex = 4;
            // 
            // dtCompletionDate
            // 
            this.dtCompletionDate.Location = new System.Drawing.Point(112, 32);
            this.dtCompletionDate.Name = "dtCompletionDate";
            this.dtCompletionDate.Size = new System.Drawing.Size(240, 20);
            this.dtCompletionDate.TabIndex = 3;
            this.dtCompletionDate.ValueChanged += new System.EventHandler(this.dtCompletionDate_ValueChanged);
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(8, 32);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(96, 16);
            this.label4.TabIndex = 2;
            this.label4.Text = "Completion Date:";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(88, 16);
            this.label1.TabIndex = 1;
            this.label1.Text = "Type:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // comboType
            // 
            this.comboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboType.Enabled = false;
            this.comboType.Location = new System.Drawing.Point(112, 8);
            this.comboType.Name = "comboType";
            this.comboType.Size = new System.Drawing.Size(240, 21);
            this.comboType.TabIndex = 0;
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            this.imageList1.Images.SetKeyName(1, "");
            this.imageList1.Images.SetKeyName(2, "");
            // 
            // ModelCalenderControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Name = "ModelCalenderControl";
            this.Size = new System.Drawing.Size(488, 552);
            this.panel1.ResumeLayout(false);
            this.panel7.ResumeLayout(false);
            this.panel6.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Walks from the completion date one day at a time and counts only days that ValidWorkDay
        /// accepts. A positive lead walks backwards and a negative lead walks forwards, until the
        /// count reaches zero. Example: completion on a Friday, lead 2, weekdays valid: Thursday
        /// counts 1 and Wednesday counts 0, giving Wednesday.
        /// </summary>
        DateTime CalculatedateStartDate(int LeadTime)
        {
            DateTime dtcompletion = dtCompletionDate.Value;
            int lead = LeadTime;
            if (lead != 0)
            {
                for (; lead != 0; )
                {
                    // The direction is taken from the original LeadTime, not from the counter,
                    // which moves toward zero from either side.
                    if (LeadTime < 0)
                    {
                        dtcompletion = dtcompletion.AddDays(1);
                        if (ValidWorkDay(dtcompletion) && lead != 0)
                            lead++;
                    }
                    else
                    {
                        dtcompletion = dtcompletion.AddDays(-1);
                        if (ValidWorkDay(dtcompletion) && lead != 0)
                            lead--;

                    }
                }
            }
            else
            {
                // With zero lead, the completion date itself is used if it is a work day;
                // otherwise the nearest earlier work day is used.
                while (ValidWorkDay(dtcompletion) == false)
                    dtcompletion = dtcompletion.AddDays(-1);
            }
            return dtcompletion;
        }

        bool ValidWorkDay(DateTime date)
        {
            bool b =false;
            if(m_oModelDataAccess.ValidWorkDay(date))
            {
                b = true;
            }
            return b;
        }
        
        /// <summary>
        /// SelectedIndexChanged also fires when the selection is cleared, so only a single selected
        /// row is reported.
        /// </summary>
        private void listDates_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (bLoading == false)
            {
                if (ScheduleSelected != null)
                {

                    if (listDates.SelectedItems.Count == 1)
                    {
                        bLoading = true;
                        MasterScheduleData pData = (MasterScheduleData)listDates.SelectedItems[0].Tag;
                        ScheduleSelected(pData);
                        bLoading = false;

                    }
                }
            }
        }
        /// <summary>
        /// Returns the first shift instance on that date whose ShiftID matches, or a new empty
        /// instance when none does.
        /// </summary>
        private ShiftInstanceData GetShiftInstance(int ShiftID,DateTime SelectedDate)
        {
            ShiftInstanceData oSI = new ShiftInstanceData();
            List<ShiftInstanceData> ShiftTime = m_oModelDataAccess.GetShiftsForDay(SelectedDate);
            foreach (ShiftInstanceData o in ShiftTime)
            {
                if (o.ShiftID == ShiftID)
                {
                    oSI = o;
                    break;
                }
            }
            return oSI;
        }
        /// <summary>
        /// Takes the first shift in the order the data access returns them; the caller gets an
        /// empty instance for a day with no shifts.
        /// </summary>
        private ShiftInstanceData GetFirstShift(DateTime SelectedDay)
        {
            List<ShiftInstanceData> lstShifts = m_oModelDataAccess.GetShiftsForDay(SelectedDay);
            if (lstShifts.Count > 0)
                return lstShifts[0];
            else
                return new ShiftInstanceData();
        }
        private List<ShiftInstanceData> GetShifts(DateTime SelectedDay)
        {
            return m_oModelDataAccess.GetShiftsForDay(SelectedDay);
        }

        /// <summary>
        /// Builds the schedule's work-center list by merging selected, scheduled and WIP capacity
        /// in that order. Each work center therefore appears once, carrying whichever capacities
        /// apply to it. Assemblies are then attached to every center and the list is sorted.
        /// </summary>
        void LoadScheduleData(MasterScheduleData data, ShiftInstanceData si)
        {

            List<int> lstIds = new List<int>();
            for (int i = 0; i < m_alSelectedItems.Count; i++)
            {
                IViewTag pVTag = m_alSelectedItems[i];
                lstIds.Add(pVTag.SequenceID);
            }

            // Stored first because the queries below take their ShiftID from this instance.
            data.ShiftInstanceData = si;
            WorkstationList SelectedWC = m_oModelDataAccess.GetSelectedWorkCentersForSchedule(data.ScheduleID, lstIds, si.ShiftID, data.StartDate);
            WorkstationList ScheduledWC = m_oModelDataAccess.GetScheduledWorkCentersForSchedule(data.ScheduleID, data.StartDate, si.ShiftID);
            WorkstationList WIPWC = m_oModelDataAccess.GetWIPWorkCentersForSchedule(data.ScheduleID, si.ShiftID);

            data.WorkCenterDataList = MergeData(data.WorkCenterDataList, SelectedWC, CapacityType.SelectedCapacity);
            data.WorkCenterDataList = MergeData(data.WorkCenterDataList, ScheduledWC, CapacityType.ScheduleCapacity);
            data.WorkCenterDataList = MergeData(data.WorkCenterDataList, WIPWC, CapacityType.WIPCapacity);
            data.WorkCenterDataList = AddAssemblies(data.WorkCenterDataList, data.ScheduleID, lstIds, si.ShiftID, data.StartDate);
            data.WorkCenterDataList.Sort();
        }

        /// <summary>
        /// Capacity for a slot with no schedule: only scheduled and WIP usage for the date and
        /// shift, with no selected capacity or assemblies.
        /// </summary>
        void LoadCapacityData(MasterScheduleData data, int ShiftID)
        {
            WorkstationList ScheduledWC = m_oModelDataAccess.GetScheduledWorkCentersForShiftInstance(data.StartDate, ShiftID);
            WorkstationList WIPWC = m_oModelDataAccess.GetWIPWorkCentersForShiftInstance(data.StartDate, ShiftID);

            data.WorkCenterDataList = MergeData(data.WorkCenterDataList, ScheduledWC, CapacityType.ScheduleCapacity);
            data.WorkCenterDataList = MergeData(data.WorkCenterDataList, WIPWC, CapacityType.WIPCapacity);
            data.WorkCenterDataList.Sort();
        }

        private void listViewLeadTime_DoubleClick(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Lists the loaded schedules starting on that date; ShiftInstanceID 0 means every shift of
        /// the day. When nothing matches, capacity data for the slot is reported instead. Otherwise
        /// the first row is selected, which leads through listDates_SelectedIndexChanged to
        /// ScheduleSelected.
        /// </summary>
        void LoadListViewForSchedules(DateTime SelectedDate, int ShiftInstanceID, int ShiftID)
        {
            listDates.BeginUpdate();
            listDates.Items.Clear();
            foreach (MasterScheduleData m in m_alMasterScheduleDataList)
            {
                if (m.StartDate.ToShortDateString() == SelectedDate.ToShortDateString())
                {

                    if (ShiftInstanceID == 0 || m.ShiftInstanceData.ShiftInstanceID == ShiftInstanceID)
                    {
                        ListViewItem item = new ListViewItem();
                        item.Text = m.StartDate.ToShortDateString();
                        item.SubItems.Add(m.Name);
                        item.SubItems.Add(m.ShiftInstanceData.Name);
                        item.Tag = m;
                        listDates.Items.Add(item);
                    }
                }
            }
            listDates.EndUpdate();
            if (listDates.Items.Count == 0)
            {
                // A whole-day click passes ShiftID 0 here, so GetShiftInstance matches only a
                // shift whose ID is 0, or else returns an empty instance.
                LoadCapacityData(ShiftID, SelectedDate);
            }
            else
            {
                listDates.Items[0].Selected = true;
            }

        }

        /// <summary>
        /// Wraps the slot's date and shift instance in a fresh MasterScheduleData, so listeners
        /// receive capacity data with no schedule name or ID set.
        /// </summary>
        void LoadCapacityData(int ShiftID, DateTime SelectedDate)
        {
            Cursor.Current = Cursors.WaitCursor;
            MasterScheduleData data = new MasterScheduleData();
            data.StartDate = SelectedDate;
            data.ShiftInstanceData = GetShiftInstance(ShiftID, SelectedDate);
            LoadCapacityData(data, ShiftID);
            if (ScheduleSelected != null)
                ScheduleSelected(data);
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Linear search of the listed rows by ScheduleID; returns null when no row matches.
        /// </summary>
        ListViewItem GetScheduleItem(int ID)
        {
            ListViewItem pItem = null;
            foreach (ListViewItem item in listDates.Items)
            {
                if (((MasterScheduleData)item.Tag).ScheduleID == ID)
                {
                    pItem = item;
                    break;
                }
            }
            return pItem;
        }

        /// <summary>
        /// A new completion date shifts every schedule's start date, so the data is fully reloaded
        /// and the calendar repainted. The list is cleared, and listeners get an empty
        /// MasterScheduleData to clear what they show.
        /// </summary>
        private void dtCompletionDate_ValueChanged(object sender, EventArgs e)
        {
            myMonthCalendar1.CurrentMonth = dtCompletionDate.Value;
            LoadData();
            LoadShiftsIntoCalender();
            listDates.Items.Clear();
            if (ScheduleSelected != null)
                ScheduleSelected(new MasterScheduleData());
        }

        /// <summary>
        /// Fills SelectedAssemblies on each work center in place, with one data-access call per
        /// center, and returns the same list object.
        /// </summary>
        WorkCenterDataList AddAssemblies(WorkCenterDataList data, int MasterScheduleID, List<int> alWorkOrderIDs, int ShiftID, DateTime SelectedDate)
        {
            foreach (WorkCenterData wc in data)
            {
                wc.SelectedAssemblies = m_oModelDataAccess.GetSelectedWorkCentersForWorkStation(wc.ID, MasterScheduleID, alWorkOrderIDs, ShiftID, SelectedDate);
            }
            return data;
        }
        /// <summary>
        /// Raised with a listed schedule, with capacity-only data for an empty slot, or with an
        /// empty MasterScheduleData when the view has been cleared.
        /// </summary>
        public delegate void OnScheduleSelected(MasterScheduleData data);
        public event OnScheduleSelected ScheduleSelected;

        /// <summary>
        /// For each workstation in source, sets the capacity field chosen by type on every entry
        /// with the same ID, or appends a new entry built from the workstation when none exists.
        /// Example: workstation 7 in the selected list and then in the scheduled list ends up as
        /// one entry with both SelectedCapacity and ScheduledCapacity set. Returns the same list it
        /// was given.
        /// </summary>
        WorkCenterDataList MergeData(WorkCenterDataList data, WorkstationList source, CapacityType type)
        {
            foreach (Workstation ws in source)
            {
                bool bFound = false;
                foreach (WorkCenterData wc in data)
                {
                    if (wc.ID == ws.ID)
                    {
                        switch (type)
                        {
                            case CapacityType.ScheduleCapacity:
                                wc.ScheduledCapacity = ws.CapacityUsed;
                                break;
                            case CapacityType.SelectedCapacity:
                                wc.SelectedCapacity = ws.CapacityUsed;
                                break;
                            case CapacityType.WIPCapacity:
                                wc.WIPCapacity = ws.CapacityUsed;
                                break;
                        }
                        bFound = true;
                    }
                }
                if (bFound == false)
                {
                    WorkCenterData wc = new WorkCenterData();
                    wc.Department = ws.Dept;
                    wc.ID = ws.ID;
                    wc.MaxCapacity = ws.MaxCapacity;
                    switch (type)
                    {
                        case CapacityType.ScheduleCapacity:
                            wc.ScheduledCapacity = ws.CapacityUsed;
                            break;
                        case CapacityType.SelectedCapacity:
                            wc.SelectedCapacity = ws.CapacityUsed;
                            break;
                        case CapacityType.WIPCapacity:
                            wc.WIPCapacity = ws.CapacityUsed;
                            break;
                    }
                    wc.WorkCenterDescription = ws.Description;
                    wc.WorkCenterName = ws.Name;
                    wc.WorkCenterCapacityLabel = ws.CapacityLabel;
                    data.Add(wc);
                }
            }
            return data;
        }

        /// <summary>
        /// The calendar passes the drop description as sender, not the event args. The schedule
        /// whose ScheduleID equals MasterID moves to the destination day and to that day's instance
        /// of the destination shift. The calendar is then repainted and that slot listed, stopping
        /// at the first match.
        /// </summary>
        private void ChangeShift(object sender, DragEventArgs ee)
        {
            if (sender != null)
            {
                MasterDropData data = (MasterDropData)sender;
                foreach (MasterScheduleData m in m_alMasterScheduleDataList)
                {
                    if (m.ScheduleID == data.MasterID)
                    {
                        m.StartDate = data.DestinationCell.CellDate;
                        // The instance is looked up again for the new date, since shift instances
                        // are tied to a particular day.
                        m.ShiftInstanceData = GetShiftInstance(data.DestinationShift.ShiftID, m.StartDate);
                        LoadShiftsIntoCalender();
                        LoadListViewForSchedules(data.DestinationCell.CellDate, m.ShiftInstanceData.ShiftInstanceID, m.ShiftInstanceData.ShiftID);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Lists only the schedules on the clicked shift instance of that day.
        /// </summary>
        private void myMonthCalendar1_DateShiftClicked(Cell sender, Shift shift, EventArgs e)
        {
            Cell oCell = sender;
            LoadListViewForSchedules(oCell.CellDate, shift.ShiftInstanceID, shift.ShiftID);
        }

        /// <summary>
        /// Zero IDs make LoadListViewForSchedules list every schedule of the clicked day.
        /// </summary>
        private void myMonthCalendar1_DateClicked(object sender, EventArgs e)
        {
            Cell oCell = (Cell)sender;
            LoadListViewForSchedules(oCell.CellDate, 0, 0);
        }

        /// <summary>
        /// Changing the month repaints shifts for the newly shown days without reloading schedules;
        /// the list is cleared and listeners get an empty MasterScheduleData.
        /// </summary>
        private void ButBack_Click(object sender, EventArgs e)
        {
            myMonthCalendar1.CurrentMonth = myMonthCalendar1.CurrentMonth.AddMonths(-1);
            LoadShiftsIntoCalender();
            listDates.Items.Clear();
            if (ScheduleSelected != null)
                ScheduleSelected(new MasterScheduleData());
        }

        /// <summary>
        /// Mirrors ButBack_Click one month forward: schedules are not reloaded, the list is cleared
        /// and listeners are sent an empty MasterScheduleData.
        /// </summary>
        private void butForward_Click(object sender, EventArgs e)
        {
            myMonthCalendar1.CurrentMonth = myMonthCalendar1.CurrentMonth.AddMonths(1);
            LoadShiftsIntoCalender();
            listDates.Items.Clear();
            if (ScheduleSelected != null)
                ScheduleSelected(new MasterScheduleData());

        }

    }

}
