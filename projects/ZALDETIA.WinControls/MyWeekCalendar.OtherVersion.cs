/*
 * A week calendar control that paints one column per day and one row per hour, shades work hours
 * from each day's work times, and lets the user select hour cells by dragging. The constructor
 * builds the day list between the start and end dates, and each day gets 24 hour items marked from
 * its work times. Painting reads those items, and the mouse handlers map pixels back to hour items
 * and keep the shared selection collection and each item's Selected flag in step. Pressing on an
 * already selected cell drags the whole selection out of the control, and a drop raises
 * CellDragDrop.
 */
namespace ZALDETIA.WinControls
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
    using ZALDETIA.WinControls.Component;
    using ZALDETIA.WinControls.Utils;

    public class MyWeekCalendar : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Days is built from StartDate and EndDate only in the constructor, so changing these
		/// properties later does not add or remove day columns.
		/// </summary>
		private DateTime startDate;
		private DateTime endDate;
		private CellFormat cellFormat;
		/// <summary>
		/// Holds the same HourItem objects whose Selected flag is set; painting reads the flags and
		/// drag and drop hands out this collection.
		/// </summary>
		private HourItemCollection selectedHours;
		/// <summary>
		/// The cell under the left-button press, used as the fixed end of a drag selection;
		/// mouseDownDayIndex records its column.
		/// </summary>
		private HourItem mouseDownItem;
		private HourItem mouseMoveItem;
		private int mouseDownDayIndex;
		/// <summary>
		/// Pixel sizes of the date header row and the hour label column; painting and both hit-test
		/// methods subtract the same values, so they must stay in step.
		/// </summary>
		private float headerHeight = 25;
		private float timeLabelWidth = 50;
		private bool showDescription;
		private ArrayList days;

		[Category("DragDrop")]
		public event ZALDETIA.WinControls.Utils.CellDragEventHandler CellDragDrop;


		public bool ShowDescription { 
			get{ return showDescription;}
			set
			{
				if( showDescription != value)
				{
					showDescription = value;
					Invalidate();
				}
			}
		
		}

		public ArrayList Days{ get{ return days;}}


		public DateTime StartDate { 
			get{ return startDate;}
			set
			{
				if(startDate != value)
				{
					startDate = value;
				}
			}
		
		}

		public DateTime EndDate { 
			get{ return endDate;}
			set
			{
				if(endDate != value)
				{
					endDate = value;
				}
			}
		
		}

		public HourItemCollection SelectedHours{ get{ return selectedHours;}}

		public MyWeekCalendar()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.ResizeRedraw, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);

			startDate = System.DateTime.Now;
			// Five days later gives a whole-day difference of 5, so the default calendar shows
			// five columns.
			endDate = startDate.AddDays(5.0);

			cellFormat = new CellFormat();

			selectedHours = new HourItemCollection();

			days =  new ArrayList();

			showDescription = true;

			this.AllowDrop = true;
			// Runs last because it fills the days list and reads both dates.
			InitializeDefaultWeekCalendar();
		}

		private void InitializeDefaultWeekCalendar()
		{
			// Only whole days count, so a span of 4.9 days gives 4 columns, and a zero or negative
			// span leaves the day list as it was. Each day keeps the time of day of startDate.
			System.TimeSpan dateDiff = endDate.Subtract(startDate);

			int numberOfDays = dateDiff.Days;
			if(numberOfDays <= 0)
				return;

			days.Clear();
			for(Int32 i = 0; i<numberOfDays; i++)
			{
				DayItem d = new DayItem(startDate.AddDays(i));
				InitHoursCollection(d.Hours, d.WorkTimes);
				days.Add(d);
			}
		}

		/// <summary>
		/// Rebuilds every day's hour items from its current WorkTimes, which drops their selection
		/// state, and then repaints at once with Refresh instead of waiting for a queued paint.
		/// </summary>
		public void InvalidateWorkTimeOfWeek()
		{
			Int32 iDayCount = days.Count;
			if(iDayCount == 0)
				return;

			for(Int32 j = 0; j<iDayCount; j++)
			{
				DayItem d = (DayItem) days[j];
				InitHoursCollection(d.Hours, d.WorkTimes);
			}
			Refresh();
		}

		/// <param name="workTimes">Work Time applied on</param>
		private void InitHoursCollection(HourItemCollection hours, ArrayList workTimes)
		{
			hours.Clear();
			int startHour,endHour, endMinute;
			// Hour values run from 1 to 24, so index i holds Hour i+1 throughout the control.
			for(Int32 hourIndex=0; hourIndex<24; hourIndex++)
			{
				startHour = hourIndex+1;
				HourItem h = new HourItem();
				h.Hour = startHour;
				hours.Add(h);
			}

			for(Int32 workTimeIndex=0; workTimeIndex<workTimes.Count; workTimeIndex++)
			{
				// Converts the work time's start hour to a cell index. Example: 9:30 to 17:00
				// gives startHour 8 and endHour 16, so indices 8 to 15 become work hours, index 8
				// gets StartMinute 30 and index 16 is cleared with StartMinute 0.
				startHour = Math.Max(0, ((WorkTime) workTimes[workTimeIndex]).StartTime.Hour-1);
				endHour = ((WorkTime) workTimes[workTimeIndex]).EndTime.Hour-1;

				Boolean is24AM = false;
				// An end before the start, such as an end at hour 0 which gives -1, runs the work
				// range to index 23 and stores minute 0 on that last cell.
				if ( endHour < startHour || endHour == 24 )
				{
					endHour = 23;
					is24AM = true;
				}

				for(int hourIndex=startHour;hourIndex<endHour;hourIndex++)
				{
					hours[hourIndex].IsWorkHours = true;
					if(hourIndex == startHour)
					{
						hours[hourIndex].StartMinute = ((WorkTime) workTimes[workTimeIndex]).StartTime.Minute;
					}
				}
				// The end cell stays a non-work cell, but its StartMinute holds the end minute;
				// painting fills that many minutes at the top of a non-work cell in the work
				// colour.
				hours[endHour].IsWorkHours = false;
				if(is24AM)
				{
					hours[endHour].StartMinute = 0;
				}
				else
				{
					hours[endHour].StartMinute = ((WorkTime) workTimes[workTimeIndex]).EndTime.Minute;
				}
			}

		}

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
			this.SuspendLayout();
			// 
			// MyWeekCalendar
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "MyWeekCalendar";
			this.ResumeLayout(false);

		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			// Width and height are reduced by one so right and bottom edges drawn at those
			// coordinates stay inside the client area.
			System.Drawing.RectangleF cr = new RectangleF (0, 0, ClientRectangle.Width-1, ClientRectangle.Height-1);
			DrawControl(e.Graphics, cr);
		}

		private void DrawControl(System.Drawing.Graphics g, System.Drawing.RectangleF rect)
		{

			int numberOfDays=days.Count;

			int columns, rows;
			int numberOfHours = 24;

			// Every hour row shares the height left under the header. Example: a 625 pixel client
			// gives (624 - 25 - 1) / 24, about 24.9 pixels.
			float HourHeight = (rect.Height - headerHeight - 1)/numberOfHours;
			
			Brush partTimeBrush = new SolidBrush(Color.White);

			Brush grayBrush = new SolidBrush(Color.DarkGray);
			Pen grayPen = new Pen(Color.DarkGray);

			float ColumnWidth = (rect.Width - this.timeLabelWidth)/numberOfDays;

			float y=this.headerHeight;


			string hourString;
			int iHour;

			StringFormat sf = new StringFormat();
			sf.Alignment= StringAlignment.Near;
			sf.LineAlignment = StringAlignment.Near;

			g.FillRectangle(grayBrush,
				0,0,timeLabelWidth, this.headerHeight-1);

			for(rows=0; rows<numberOfHours;rows++)
			{
				//fill back color
				g.FillRectangle(grayBrush,
					rect.X, y, this.timeLabelWidth, HourHeight-1);
				
				iHour = rows+1;
				// Hours 13 to 24 are shown as 1 to 12, and "am." and "pm." are added only to the
				// first and thirteenth rows.
				if(iHour/13>0)
				{
					hourString = (iHour-12).ToString() +":00";
				}
				else
				{
					hourString = iHour.ToString() +":00";
				}
				if(iHour == 1)
				{
					hourString += " am.";
				}
				if (iHour == 13)
				{
					hourString += " pm.";
				}

				g.DrawString(hourString, 
					this.cellFormat.Font, partTimeBrush,
					rect.X, y, sf);
				
				y += HourHeight;
			}
			partTimeBrush.Dispose();
			grayBrush.Dispose();

			Brush headerBrush = new SolidBrush(cellFormat.TitleBackColor);
			Brush headerForBrush = new SolidBrush(cellFormat.TitleForeColor);
			Font headerForFont = new Font("Tahoma", 8);
			
			


			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			float x = timeLabelWidth;
			// Pixels per minute, used to split a cell at its StartMinute and to place work time
			// overlays.
			float partHeight = HourHeight/60;
			float partStart = 0;

			Brush selectionBrush = new SolidBrush(cellFormat.SelectionBackColor);
			Brush workDayBrush = new SolidBrush(cellFormat.WorkDayBackColor);
			Brush noActiveBrush = new SolidBrush(cellFormat.NoActiveBackColor);
			Brush opaBrush = new SolidBrush(Color.FromArgb(100, Color.LightYellow));


			float workTimeWidth = ColumnWidth-3;
			float workTimeHeight = 0;

			for(columns=0; columns<numberOfDays;columns++)
			{

				DayItem d = (DayItem) days[columns];

				RectangleF rh = new RectangleF(x, 0, ColumnWidth-1, headerHeight);
				
				g.FillRectangle(headerBrush, rh);
				
				g.DrawString(d.Date.ToString("MMMM dd, yyyy"), 
					headerForFont, headerForBrush, rh, sf);

				y = this.headerHeight;
				partStart = 0;

				HourItemCollection hours = d.Hours;
				for(rows=0; rows<numberOfHours;rows++)
				{
					partTimeBrush.Dispose();
					// Selection colour wins over work colour. A work cell with StartMinute paints
					// its first minutes as inactive; for example, 30 minutes at 24.9 pixels per
					// hour leaves about 12.45 pixels inactive above the work colour.
					if(hours[rows].Selected)
					{
						partTimeBrush = new SolidBrush(cellFormat.SelectionForeColor);
						g.FillRectangle(selectionBrush, 
							x, y, ColumnWidth-1, HourHeight-1);
					}
					else if(hours[rows].IsWorkHours)
					{
						partTimeBrush = new SolidBrush(cellFormat.WorkDayForeColor);
						partStart = partHeight*hours[rows].StartMinute;
						if(partStart>0)
						{
							g.FillRectangle(noActiveBrush,
								x, y, ColumnWidth-1, partStart);

							g.FillRectangle(workDayBrush,	
								x, y+partStart, ColumnWidth-1, HourHeight-1-partStart);
						}
						else
						{
							g.FillRectangle(workDayBrush,	
								x, y, ColumnWidth-1, HourHeight-1);
						}
					}
					else
					{
						partTimeBrush = new SolidBrush(cellFormat.NoActiveForeColor);
						// A non-work cell with StartMinute is the end cell of a work time, so its
						// top part is painted in the work colour.
						partStart = partHeight*hours[rows].StartMinute;
						if(partStart>0)
						{
							partTimeBrush.Dispose();
							partTimeBrush = new SolidBrush(cellFormat.WorkDayForeColor);

							g.FillRectangle(workDayBrush,
								x, y, ColumnWidth-1, partStart);

							g.FillRectangle(noActiveBrush,	
								x, y+partStart, ColumnWidth-1, HourHeight-1-partStart);
						}
						else
						{
							g.FillRectangle(noActiveBrush,
								x, y, ColumnWidth-1, HourHeight-1);
						}
					}
					y += HourHeight;
				}
				partTimeBrush.Dispose();
				partTimeBrush = new SolidBrush(Color.Black);
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;

				// Draws each work time as a translucent box with its description on top of the
				// cells. Example: a 9:30 start gives y = 8 × HourHeight + 30 × partHeight + 25,
				// and the height is Duration times HourHeight.
				int workTimeCount = d.WorkTimes.Count;
				for(rows=0; rows<workTimeCount;rows++)
				{
					WorkTime wt = (WorkTime)d.WorkTimes[rows];
					
					y = (wt.StartTime.Hour-1)*HourHeight + wt.StartTime.Minute*partHeight + headerHeight;

					workTimeHeight = wt.Duration*HourHeight;
				
					RectangleF r =new RectangleF(x, y, workTimeWidth, workTimeHeight);
					g.FillRectangle(opaBrush, r);
					g.DrawString(wt.Description, this.cellFormat.Font, partTimeBrush,r);

					g.DrawRectangle(grayPen, Rectangle.Round(r));
				}
				x += ColumnWidth;
			}


			partTimeBrush.Dispose();
			opaBrush.Dispose();
			headerBrush.Dispose();
			headerForBrush.Dispose();
			headerForFont.Dispose();
			selectionBrush.Dispose();
			workDayBrush.Dispose();
			noActiveBrush.Dispose();
			sf.Dispose();
			grayPen.Dispose();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			if(e.Button == MouseButtons.Left)
			{
				// Capturing the mouse keeps move events coming while dragging outside the control,
				// and OnMouseMove extends the selection only while capture is held.
				Capture = true;
				
				HourItem h = GetHourAt(e.X, e.Y);

				if(h==null)
					return;

				// Pressing on a selected cell starts a drag of the whole selection collection
				// instead of starting a new selection. DoDragDrop does not return until the drag
				// ends.
				if(h.Selected== true)
				{
					this.DoDragDrop(selectedHours, DragDropEffects.All);
					return;
				}

				ClearSelectedItems();
				mouseDownItem = h;
				h.Selected = true;
				this.selectedHours.Add(h);
				Invalidate();

				int dayIndex = GetDayIndexAt(e.X, e.Y);
				if(dayIndex != -1)
				{
					mouseDownDayIndex = dayIndex;
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
			if(this.Capture)
			{
				HourItem h = GetHourAt(e.X, e.Y);
				if(h==null || mouseDownItem==null)
					return;
				
				mouseMoveItem = h;
				if(this.selectedHours.Contains(h) == false)
				{
					h.Selected = true;
					this.selectedHours.Add(h);
					Invalidate();
				}
				// The selection is rebuilt from scratch on every move, from the press cell to the
				// current cell, so a shrinking drag also unselects cells.
				int dayIndex = GetDayIndexAt(e.X, e.Y);
				if(dayIndex != -1)
				{
					this.ClearSelectedItems();
					int startHour, endHour;

					if(dayIndex.Equals(mouseDownDayIndex))
					{
						// Same column: both ends are included. Example: press on Hour 3 and move
						// to Hour 7, which selects indices 2 to 6.
						if(mouseDownItem.Hour<h.Hour)
						{
							startHour = mouseDownItem.Hour - 1;
							endHour = h.Hour;
						}
						else
						{
							startHour = h.Hour - 1;
							endHour = mouseDownItem.Hour;
						}
						
						DayItem d = (DayItem) days[dayIndex];
						
						for(Int32 i = startHour; i<endHour; i++)
						{
							d.Hours[i].Selected = true;
							this.selectedHours.Add(d.Hours[i]);
						}
					}
					else
					{
						int minDay, maximDay;
						// Across columns, the earlier day is selected from its start index to the
						// end of the day, the later day from midnight up to its end hour, and any
						// days between are selected whole. Example: press on day 1 at Hour 10 and
						// move to day 3 at Hour 4, which selects indices 9 to 23, all of day 2,
						// and indices 0 to 3.
						if(dayIndex > mouseDownDayIndex)
						{
							minDay = mouseDownDayIndex;
							maximDay = dayIndex + 1;

							startHour = mouseDownItem.Hour - 1;
							endHour = h.Hour;
						}
						else
						{
							minDay = dayIndex;
							maximDay = mouseDownDayIndex + 1;

							startHour = h.Hour - 1;
							endHour = mouseDownItem.Hour;
						}

						for(Int32 d = minDay; d<maximDay; d++)
						{
							DayItem di = (DayItem) days[d];
							if(d == minDay)
							{
								for(Int32 i=startHour; i<24; i++)
								{
									di.Hours[i].Selected = true;
									this.selectedHours.Add(di.Hours[i]);
								}
							}															
							else
							if(d == (maximDay - 1))
							{
								for(Int32 i=0; i<endHour; i++)
								{
									di.Hours[i].Selected = true;
									this.selectedHours.Add(di.Hours[i]);
								}
							}
							else
							{
								for(Int32 i=0; i<di.Hours.Count; i++)
								{
									di.Hours[i].Selected = true;
									this.selectedHours.Add(di.Hours[i]);
								}
							}
						}
					}
					Invalidate();
				}
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			// Releasing capture ends range updates until the next left press.
			Capture = false;
		}


		protected override void OnDragEnter(DragEventArgs e)
		{
			base.OnDragEnter (e);
			this.AllowDrop = true;
			// Any dragged data is accepted as a copy.
			e.Effect = DragDropEffects.Copy;
		}


		protected override void OnDragDrop(DragEventArgs e)
		{
			base.OnDragDrop (e);

			if(CellDragDrop != null)
			{
				CellDragEventArgs ee = new CellDragEventArgs(System.DateTime.Now, System.DateTime.Now);
				// The handler receives a null sender, the current time as both dates, and the
				// original drag arguments.
				CellDragDrop(null, ee, e);
			}
		}

		public void ClearSelectedItems()
		{
			// Flags are cleared before the list is emptied, so painting no longer highlights items
			// that leave the selection.
			int iCount = selectedHours.Count;
			for(int i=0; i<iCount; i++)
			{
				this.selectedHours[i].Selected = false;
			}
			selectedHours.Clear();
		}

		/// <summary>
		/// Walks the column edges from the label column rightwards. The result depends only on x,
		/// and it is -1 over the labels, past the last column or when there are no days.
		/// </summary>
		public int GetDayIndexAt(Int32 x, Int32 y)
		{
			int day = (int) days.Count;
			if(day == 0)
				return -1;

			float firstX = timeLabelWidth;
			int hourColumns = 24;

			float h = (this.ClientRectangle.Height - headerHeight - 1)/hourColumns;
			float f = (this.ClientRectangle.Width - timeLabelWidth)/day;

			if(x<timeLabelWidth)
				return -1;
			for(int i=0; i<day; i++)
			{
				firstX += f;
				if(x < firstX)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Finds the column the same way as GetDayIndexAt and then walks the row edges down from
		/// the header. It returns null over the labels, over the header row or below the last row.
		/// </summary>
		public HourItem GetHourAt(Int32 x, Int32 y)
		{
			int day = (int) days.Count;
			if(day == 0)
				return null;

			float firstX = timeLabelWidth;
			int hourColumns = 24;

			float h = (this.ClientRectangle.Height - headerHeight - 1)/hourColumns;
			float f = (this.ClientRectangle.Width - timeLabelWidth)/day;

			
			if(x<timeLabelWidth)
				return null;

			for(int i=0; i<day; i++)
			{
				firstX += f;
				if(x < firstX)
				{
					DayItem d = (DayItem) days[i];
					int hours = d.Hours.Count;
					if(hours == 0)
						return null;

					float firstY = headerHeight;




					if(y<headerHeight)
					{
						return null;
					}

					for(int j = 0; j<hours; j++)
					{
						firstY += h;
						if(y<firstY)
						{
							return  d.Hours[j];
						}
					}
					return null;
				}
			}
			return null;
		}



	}
}
