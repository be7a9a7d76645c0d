/*
 * Draws and drives a week planner grid: a column of hour labels on the left, one column per day
 * and 24 hour rows under a header of dates. Initialize builds the days list of DayItem objects,
 * and InitHoursCollection turns each day's WorkTimes into per-row work flags and minute offsets.
 * DrawControl paints those rows and then overlays the work-time boxes. Mouse handlers select rows
 * while the mouse is captured, pressing on an already selected row starts a drag of selectedHours,
 * and a drop raises CellDragDrop. Drawing and hit testing share days, headerHeight and
 * timeLabelWidth, so all three must agree on the grid layout.
 */
#region Using directives
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;

using ZALDETIA.WinControls.Data;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Utils;

#endregion

namespace ZALDETIA.WinControls
{
	/// <summary>
    /// Summary description for MyWeekCalendar.
	/// </summary>
	public class MyWeekCalendar : System.Windows.Forms.UserControl
	{
		#region events
		[System.ComponentModel.Category("DragDrop")]
		public event ZALDETIA.WinControls.Utils.CellDragEventHandler CellDragDrop;
		#endregion events

		#region constructor and destructor
        public MyWeekCalendar()
		{
			// This call is required by the Windows.Forms Designer.
            InitializeComponent();

			// User painting, painting only in WM_PAINT and double buffering keep the grid from
			// flickering; ResizeRedraw is needed because every row and column size is derived from
			// the current client size.
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.ResizeRedraw, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);

			// These are created here rather than in Initialize, so painting before Initialize
			// finds an empty days list and a usable format.
			m_oCellFormat = new CellFormat();
			selectedHours = new HourItemCollection();
            days = new ArrayList();
		}
		#endregion constructor and destructor

        #region properties
        public bool ShowDescription
        {
            set
            {
                // Repaints only on an actual change. Initialize sets the field directly to true,
                // so the value stays false until then.
                if (this.showDescription != value)
                {
                    this.showDescription = value;
                    this.Invalidate();
                }
            }

            get { return this.showDescription; }
        }

        /// <summary>
        /// This is the live list of DayItem objects that painting and hit tests read; after
        /// changing a day's WorkTimes, call InvalidateWorkTimeOfWeek so its hour rows are rebuilt.
        /// </summary>
        public ArrayList Days
        {
            get { return this.days; }
        }

        public HourItemCollection SelectedHours
        {
            get { return this.selectedHours; }
        }

        /// <summary>
        /// Height of the date header and width of the hour-label column, in pixels; drawing,
        /// GetDayIndexAt and GetHourAt all offset from these.
        /// </summary>
        private float headerHeight = 25;
        private float timeLabelWidth = 50;
        #endregion properties

        #region public methods
        /// <summary>
        /// Must run before InitializeCalendar, which uses the data access object and m_oDays set
        /// here.
        /// </summary>
        public void Initialize(ICalendarDataAccess da)
        {			
			m_oDataAccess = da;

			m_dtStartDate = DateTime.Now;
			// DateTime.Now keeps its time of day, but the span to the end is exactly five days, so
			// InitializeDefaultWeekCalendar builds five columns starting today.
			m_dtEndDate = m_dtStartDate.AddDays(5);
			m_oDays = new CalendarDayCollection();
			showDescription = true;

			// OnDragEnter and OnDragDrop are only raised once drops are allowed.
			this.AllowDrop = true;

			this.InitializeDefaultWeekCalendar();
		}

		/// <summary>
		/// Fills m_oDays from the data access object for the given branch. It adds to that
		/// collection without clearing it, and it does not touch days, which is what gets drawn.
		/// </summary>
		public void InitializeCalendar(DateTime start, DateTime end, Branch branch)
		{
			m_dtStartDate = new DateTime(start.Year, start.Month, start.Day);
			m_dtEndDate = new DateTime(end.Year, end.Month, end.Day);	
			m_oCurrentBranch = branch;
			
			// The loop starts from the truncated m_dtStartDate, so a start with a time of day
			// still compares midnight to midnight against the end; the end day is included.
			for (DateTime t = m_dtStartDate; t.CompareTo(m_dtEndDate) <= 0; t = t.AddDays(1))
			{
				CalendarDay day = m_oDataAccess.GetWorkCalendarDay(branch.ID, t, true);
				m_oDays.Add(day);	
			}
		}

		private void InitializeDefaultWeekCalendar()
		{
			// TimeSpan.Days counts whole days only, so a span of 4.9 days gives 4 columns; zero or
			// a negative span leaves the existing days untouched.
			TimeSpan ts = this.m_dtEndDate.Subtract(m_dtStartDate);
			int nDays = ts.Days;
			if (nDays <= 0)
				return;
			days.Clear();
            for (int i = 0; i < nDays; i++)
            {
                DateTime dt = this.m_dtStartDate.AddDays(i);
                DayItem d = new DayItem(dt);
                this.InitHoursCollection(d.Hours, d.WorkTimes);
                days.Add(d);
            }
		}

		/// <summary>
		/// Rebuilding replaces every HourItem, so items still held in selectedHours no longer
		/// belong to any day's Hours.
		/// </summary>
		public void InvalidateWorkTimeOfWeek()
		{
			int nDays = days.Count;
			if (nDays == 0)
				return;
			for (int i = 0; i < nDays; i++)
			{
                DayItem d = (DayItem)days[i];
                this.InitHoursCollection(d.Hours, d.WorkTimes);
            }	
			this.Refresh();
		}

        /// <summary>
        /// Row index j holds Hour j+1, so a clock hour H is found at index H-1. Work times are
        /// applied in list order, and a later one overwrites the flags of rows it shares with an
        /// earlier one.
        /// </summary>
        private void InitHoursCollection(HourItemCollection hours, ArrayList workTimes)
        {
            hours.Clear();
			for (int j = 0; j < 24; j++)
			{
				int hr = j + 1;
				HourItem hTemp = new HourItem();
				hTemp.Hour = hr;
				hours.Add(hTemp);
			}
			
			for (int i = 0; i < workTimes.Count; i++)
			{
				// Example for 9:30 to 17:15: startHour 8 and stopHour 16. Rows 8 to 15 become work
				// hours, and row 8 gets StartMinute 30. Row 16 stays non-work with StartMinute 15,
				// which is painted as 15 minutes of work at its top.
				int startHour = Math.Max(0, ((WorkTime)workTimes[i]).StartTime.Hour - 1);
				int stopHour = ((WorkTime)workTimes[i]).EndTime.Hour - 1;
                bool over = false;
				// An end that falls before the start, such as 22:00 to 02:00 (stopHour 1), is cut
				// off at the last row; the row before it is the last work row and the final row
				// gets no minute offset.
				if (stopHour < startHour || stopHour == 24)
                {
                    stopHour = 23;
                    over = true;
                }
				
				// When start and stop give the same row, such as 9:00 to 9:45, this loop runs zero
				// times and the row is only marked non-work with StartMinute 45.
				for (int l = startHour; l < stopHour; l++)
				{
					hours[l].IsWorkHours = true;
					if (l == startHour)
					{
						hours[l].StartMinute = ((WorkTime)workTimes[i]).StartTime.Minute;
					}
				}
				hours[stopHour].IsWorkHours = false;
                if (over)
                    hours[stopHour].StartMinute = 0;
                else
				    hours[stopHour].StartMinute = ((WorkTime)workTimes[i]).EndTime.Minute;
			}
        }
		#endregion public methods

		#region private methods
		
		#region overrides methods
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		// Required method for Designer support - do not modify
		// the contents of this method with the code editor.
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			// Shrinking by one pixel keeps the right and bottom edges of the last column and row
			// inside the visible area.
			Rectangle clientRect = new Rectangle(0, 0, this.ClientRectangle.Width - 1, this.ClientRectangle.Height - 1);
			DrawControl(e.Graphics, clientRect);
		}

        /// <summary>
        /// Draws hour labels, day headers, one cell per hour and then work-time boxes, and disposes
        /// every GDI object it created. With a 551 by 626 client and five days, rect is 550 by 625,
        /// dayWidth is (550-50)/5 = 100 and hourHeight is (625-25-1)/24, about 24.96.
        /// </summary>
        private void DrawControl(Graphics g, RectangleF rect)
        {
            #region local instance define
			int nDays = days.Count;

			int i, j, k;
            int hours = 24;

			float hourHeight = (rect.Height - this.headerHeight - 1f)/hours;
			
			Brush backBrush = new SolidBrush(Color.White);
			Brush titleBackBrush = new SolidBrush(Color.DarkGray);
			Pen borderPen = new Pen(Color.DarkGray);
			// With no days this divides by zero and yields infinity, but the day loop below then
			// runs zero times.
			float dayWidth = (rect.Width - this.timeLabelWidth) / nDays;
            float yPos = headerHeight;
			string hrString;
			int hr;
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Near;
			sf.LineAlignment = StringAlignment.Near;

			g.FillRectangle(titleBackBrush, 0, 0, this.timeLabelWidth, headerHeight - 1);
			
			// Draw time text.
			for (i = 0; i < hours; i++)
			{
				g.FillRectangle(titleBackBrush, rect.X, yPos, this.timeLabelWidth, hourHeight - 1);
				hr = i + 1;
				// hr/13 is nonzero from hr 13 on, so rows read 1:00 am. through 12:00, then 1:00
				// pm. through 12:00 again. Row 11 shows 12:00, and row 23 is the last row, also
				// showing 12:00.
				if (hr/13 > 0)
				{
					hrString = (hr - 12).ToString() + ":00";
				}
				else
				{
					hrString = hr.ToString() + ":00";
				}

				if (hr == 1)
				{
					hrString += " am.";
				}
				if (hr == 13)
				{
					hrString += " pm.";
				}
                g.DrawString(hrString, m_oCellFormat.Font, backBrush, rect.X, yPos, sf);
				yPos += hourHeight;
			}

			backBrush.Dispose();
			titleBackBrush.Dispose();

			Brush titleBrush = new SolidBrush(m_oCellFormat.TitleBackColor);
			Brush titleTextBrush = new SolidBrush(m_oCellFormat.TitleForeColor);
			Font titleFont = new Font("Tahoma", 8);
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			//draw calendar
			float left = this.timeLabelWidth;
            // This is the height of one minute, used to place partial-hour edges. With hourHeight
            // 25 and StartMinute 30, the split falls 12.5 pixels down the cell.
            float subHourHeight = hourHeight/60;
            float hrOffset = 0;

            Brush selectionBrush = new SolidBrush(m_oCellFormat.SelectionBackColor);
            Brush workdayBrush = new SolidBrush(m_oCellFormat.WorkDayBackColor);
            Brush noActiveBrush = new SolidBrush(m_oCellFormat.NoActiveBackColor);

            // Alpha 100 leaves the work-time boxes translucent so the cell colours beneath stay
            // visible.
            Brush highlightBrush = new SolidBrush(Color.FromArgb(100, Color.LightYellow));
            float itemWidth = dayWidth - 3;
			float itemHeight = 0;
            for (i = 0; i < nDays; i++)
            {
                DayItem d = (DayItem)days[i];
                RectangleF titleRect = new RectangleF(left, 0, dayWidth - 1, headerHeight);
                g.FillRectangle(titleBrush, titleRect);
                
                g.DrawString(d.Date.ToString("MMMM dd, yyyy"), titleFont, titleTextBrush, titleRect, sf);

                yPos = headerHeight;
                hrOffset = 0;
                HourItemCollection hs = d.Hours;
                for (j = 0; j < hours; j++)
                {
                    backBrush.Dispose();
                    // Selection overrides work state and paints the whole cell in the selection
                    // colour.
                    if (hs[j].Selected)
                    {
                        backBrush = new SolidBrush(m_oCellFormat.SelectionForeColor);
                        g.FillRectangle(selectionBrush, left, yPos, dayWidth - 1, hourHeight - 1);
                    }
                    else
                    {
                        if (hs[j].IsWorkHours)
                        {
                            backBrush = new SolidBrush(m_oCellFormat.WorkDayForeColor);
                            // For a work row, StartMinute marks where work begins: the part above
                            // it is inactive and the rest is work colour.
                            hrOffset = subHourHeight * hs[j].StartMinute;
                            if (hrOffset > 0)
                            {
                                g.FillRectangle(noActiveBrush, left, yPos, dayWidth - 1, hrOffset);
                                g.FillRectangle(workdayBrush, left, yPos + hrOffset, dayWidth - 1, hourHeight - 1 - hrOffset);
                            }
                            else
                            {
                                g.FillRectangle(workdayBrush, left, yPos, dayWidth - 1, hourHeight - 1);
                            }
                        }
                        else
                        {
                            backBrush = new SolidBrush(m_oCellFormat.NoActiveForeColor);
                            hrOffset = subHourHeight * hs[j].StartMinute;
                            // For a non-work row, StartMinute marks where work ended: the part
                            // above it is work colour and the rest is inactive.
                            if (hrOffset > 0)
                            {
                                backBrush.Dispose();
                                backBrush = new SolidBrush(m_oCellFormat.WorkDayForeColor);
                                g.FillRectangle(workdayBrush, left, yPos, dayWidth - 1, hrOffset);
                                g.FillRectangle(noActiveBrush, left, yPos + hrOffset, dayWidth - 1, hourHeight - 1 - hrOffset);
                            }
                            else
                            {
                                g.FillRectangle(noActiveBrush, left, yPos, dayWidth - 1, hourHeight - 1);                         
                            }
                        }
                    }
                    yPos += hourHeight;
                }

                backBrush.Dispose();
                backBrush = new SolidBrush(Color.Black);

                sf.Alignment = StringAlignment.Center;
                sf.LineAlignment = StringAlignment.Center;
                ArrayList ws = d.WorkTimes;
                int z = ws.Count;
                for (k = 0; k < z; k++)
                {
                    WorkTime workTime = (WorkTime)ws[k];
                    float itemLeft = left;
                    // Uses the same Hour-1 row mapping as InitHoursCollection. A 9:30 start with
                    // hourHeight 25 gives 8*25 + 30*(25/60) + 25 = 237.5.
                    float itemTop = (float)(workTime.StartTime.Hour - 1) * hourHeight + (float)workTime.StartTime.Minute * subHourHeight + this.headerHeight;
                    // Duration is scaled by hourHeight, so one unit of Duration spans one row.
                    itemHeight = (float)workTime.Duration * hourHeight;
                    RectangleF temp = new RectangleF(itemLeft, itemTop, itemWidth, itemHeight);
                    g.FillRectangle(highlightBrush, temp);
                    if (this.showDescription)
                        g.DrawString(workTime.Description, this.m_oCellFormat.Font, backBrush, temp);
                    g.DrawRectangle(borderPen, Rectangle.Round(temp));
                }
                left = left + dayWidth;
            }
            
            backBrush.Dispose();
            highlightBrush.Dispose();
            titleBrush.Dispose();
            titleTextBrush.Dispose();
            titleFont.Dispose();
			selectionBrush.Dispose();
			workdayBrush.Dispose();
			noActiveBrush.Dispose();
			sf.Dispose();
			borderPen.Dispose();
            #endregion local instance define
        }

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			if (e.Button == MouseButtons.Left)
			{ 
				// Capturing the mouse keeps move events coming to this control while dragging out
				// a selection, even outside its bounds.
				this.Capture = true;
				HourItem h = this.GetHourAt(e.X, e.Y);
				if (h == null)
					return;
				if (h.Selected == true)
				{
					// Pressing on a row that is already selected drags the whole selection with
					// the selectedHours collection as the data; the method returns without
					// changing the selection.
					this.DoDragDrop(this.selectedHours, DragDropEffects.All);
					return;
				}		
			
				this.ClearSelectedItems();

				mouseDownItem = h;
				h.Selected = true;
				selectedHours.Add(h);

				this.Invalidate();

				// GetHourAt uses the same column arithmetic, so a non-null hour means this finds
				// that hour's day; mouseDownDayIndex is the anchor for OnMouseMove.
				int indexOfDay = GetDayIndexAt(e.X, e.Y);
				if (indexOfDay != -1)
				{
					mouseDownDayIndex = indexOfDay;
				}
			}
		}

		/// <summary>
		/// Recomputes the selection as the time range between the anchor row and the row under the
		/// cursor, reading time left to right across days and top to bottom within a day.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
			if (this.Capture)
			{
				HourItem h = this.GetHourAt(e.X, e.Y);
				if (h == null || mouseDownItem == null)
					return;
				mouseMoveItem = h;
				if (selectedHours.Contains(h) == false)
				{
					h.Selected = true;
					selectedHours.Add(h);
					this.Invalidate();
				}

				int dayIndex = this.GetDayIndexAt(e.X, e.Y);
				if (dayIndex != -1)
				{
					// The selection is rebuilt from scratch, so the single row added just above is
					// replaced by the full range.
					ClearSelectedItems();
					int start;
					int stop;
					if (dayIndex.Equals(mouseDownDayIndex))
					{
						if (mouseDownItem.Hour < h.Hour)
						{
							// Hours are 1-based, so an anchor at Hour 9 dragged to Hour 12 gives
							// indices 8 to 11: both end rows and those between.
							start = mouseDownItem.Hour - 1;
							stop = h.Hour;
						}
						else
						{
							start = h.Hour - 1;
							stop = mouseDownItem.Hour;
						}
						DayItem d = (DayItem)days[dayIndex];
						for (int i = start; i < stop; i++)
						{
							d.Hours[i].Selected = true;
							selectedHours.Add(d.Hours[i]);
						}
					}
					else
					{
						int begin;
						int end;
						// The earlier day supplies the starting hour. A range from Hour 20 on day
						// 1 to Hour 3 on day 3 selects rows 19 to 23 of day 1, all of day 2 and
						// rows 0 to 2 of day 3.
						if (dayIndex > mouseDownDayIndex)
						{
							begin = mouseDownDayIndex;
							end = dayIndex + 1;							
							start = mouseDownItem.Hour - 1;
							stop = h.Hour;
						}
						else
						{
							begin = dayIndex;
							end = mouseDownDayIndex + 1;
							start = h.Hour - 1;
							stop = mouseDownItem.Hour;
						}
						for (int i = begin; i < end; i++)
						{
							DayItem d = (DayItem)days[i];
							if (i == begin)
							{
								for (int k = start; k < 24; k++)
								{
									d.Hours[k].Selected = true;
									selectedHours.Add(d.Hours[k]);
								}
							}
							else if (i == (end-1))
							{
								for (int k = 0; k < stop; k++)
								{
									d.Hours[k].Selected = true;
									selectedHours.Add(d.Hours[k]);
								}
							}
							else
							{
								for (int k = 0; k < d.Hours.Count; k++)
								{
									d.Hours[k].Selected = true;
									selectedHours.Add(d.Hours[k]);
								}
							}		
						}               
					}   
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Releasing the mouse only ends capture; the selection stays for a later drag.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			this.Capture = false;
		}

		protected override void OnDragEnter(DragEventArgs e)
		{
			base.OnDragEnter (e);
			this.AllowDrop = true;
			// Any dragged data is accepted as a copy, without checking its format.
			e.Effect = DragDropEffects.Copy;
		}

		protected override void OnDragDrop(DragEventArgs e)
		{			
			base.OnDragDrop (e);
			if (CellDragDrop != null)
			{
				// Both times passed to handlers are the current time, not the cell under the drop;
				// e carries the drop data, and its X and Y are screen coordinates, so
				// PointToClient is needed before calling GetHourAt.
				CellDragEventArgs ce = new CellDragEventArgs(DateTime.Now, DateTime.Now);
				CellDragDrop(null, ce, e);
			}
		}
		#endregion overrides methods

		#region other private methods
		/// <summary>
		/// Each held item is unflagged before the list is emptied, so the painted state and the
		/// collection stay in step.
		/// </summary>
		public void ClearSelectedItems()
		{
			int count = selectedHours.Count;
			for (int i = 0; i < count; i++)
			{
				selectedHours[i].Selected = false;
			}
			selectedHours.Clear();
		}

		/// <summary>
		/// Only x is used; every row in a column maps to the same day. Example: width 551 and five
		/// days give dayWidth 100.2, so x = 160 lies past 150.2 and before 250.4 and returns 1.
		/// </summary>
		public int GetDayIndexAt(int x, int y)
		{
			int count = this.days.Count;
			if (count == 0)
				return -1;

			float left = this.timeLabelWidth;
			// Columns here are measured on the full client width, while DrawControl uses one pixel
			// less, so hit boundaries can sit a fraction of a pixel from the painted lines.
			float dayWidth = (this.ClientRectangle.Width - this.timeLabelWidth) / count;

			if (x < left)
				return -1;

			for (int i = 0; i < count; i++)
			{
				left = left + dayWidth;
				if (x < left)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Returns null in the label column, in the header, below the last row or when the day has
		/// no hours; otherwise it returns the live HourItem from days.
		/// </summary>
		public HourItem GetHourAt(int x, int y)
		{
			int count = this.days.Count;
			if (count == 0)
				return null;

			float left = this.timeLabelWidth;
			int hours = 24;
			float hourHeight = (this.ClientRectangle.Height - this.headerHeight - 1)/hours;
			float dayWidth = (this.ClientRectangle.Width - this.timeLabelWidth) / count;

			if (x < left)
				return null;

			for (int i = 0; i < count; i++)
			{
				left = left + dayWidth;
				if (x < left)
				{
					DayItem d = (DayItem)days[i];
					int j = d.Hours.Count;
					if (j == 0)
					{
						return null;
					}

					float top = this.headerHeight;

					if (y < top)
					{
						return null;
					}

					for (int k = 0; k < j; k++)
					{
						top = top + hourHeight;
						if (y < top)
						{
							return d.Hours[k];
						}
					}
					return null;
				}
			}
			return null;
		}
		#endregion other private methods		
		#endregion private methods

		#region private members
		// Required designer variable.
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// m_oDays and m_oCurrentBranch are set only by InitializeCalendar; drawing and hit testing
		/// use days instead.
		/// </summary>
		private ICalendarDataAccess	m_oDataAccess;
		private Branch m_oCurrentBranch = null;
		private CalendarDayCollection m_oDays = null;
		private DateTime m_dtStartDate;
		private DateTime m_dtEndDate;
		private CellFormat m_oCellFormat;
		private HourItemCollection selectedHours;
		/// <summary>
		/// The row pressed first anchors each range built in OnMouseMove; if no press has happened
		/// yet, it is null and moves are ignored.
		/// </summary>
		private HourItem mouseDownItem;
		private HourItem mouseMoveItem;
		/// <summary>
		/// Index into days of the anchor row's column; OnMouseDown sets it together with
		/// mouseDownItem.
		/// </summary>
		private int mouseDownDayIndex;

		private bool showDescription;
        private ArrayList days = null;
        #endregion private members
    }
}
