/*
 * A Windows Forms control that paints one day as stacked hour rows under a date header and shades
 * work and non-work time from a list of work periods. The user can drag with the left button to
 * select a contiguous run of rows. InitHoursCollection builds the rows from the work periods.
 * Painting, hit testing and selection all index into that same hour list. Row height is the client
 * height minus the header, divided by the row count. Initialize stores the date, enables drops and
 * builds the rows, and a drop raises CellDragDrop to its subscribers.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;
using ZALDETIA.WinControls.Utils;
using ZALDETIA.WinControls.Component;

namespace ZALDETIA.WinControls
{									     
	public class MyDayCalendar : System.Windows.Forms.UserControl
	{						  
		private bool showDescription;
		
		/// <summary>
		/// Backing delegate for CellDragDrop; only OnDragDrop invokes it.
		/// </summary>
		private CellDragEventHandler myCellDragDrop;
		[Category("DragDrop")]
		public event CellDragEventHandler CellDragDrop 
		{
			add { myCellDragDrop += value ; }
			remove { myCellDragDrop -= value ; }
		}

		public bool ShowDescription
		{
			get { return showDescription; }
			set 
			{ 
				if (showDescription != value)
				{
					showDescription = value;
					this.Invalidate();
				}
			}
		}

		
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private ICalendarDataAccess m_oDataAccess;

		private string		dayID;
		private DateTime	date;
		private HourItemCollection hours;
		private HourItemCollection selectedItems;
		private HourItem mouseDownItem;
		private HourItem mouseMoveItem;
		private CellFormat cellFormat;
		/// <summary>
		/// Header height in pixels; both DrawControl and GetItemAt subtract it before splitting the
		/// rest into rows.
		/// </summary>
		private float headerHeight = 20;
		/// <summary>
		/// WorkTime periods; only their hour and minute parts are read when building rows and
		/// drawing descriptions.
		/// </summary>
		private ArrayList workTimes;


		public DateTime CurrentDate
		{
			get {return date;}
			set 
			{ 
				if (date != value)
				{
					date = value;
					this.Invalidate(); 
				}
			}
		}
		public string DayID 
		{
			get { return dayID;}
			set 
			{
				// Selection is cleared first because InitHoursCollection replaces the HourItem
				// objects, so old selected items would linger in selectedItems; Refresh then
				// repaints at once.
				dayID = value;
				ClearSelectedItems();
				InitHoursCollection();
				this.Refresh();
			}
		}
		public HourItemCollection Hours 
		{
			get { return hours;}
		}
		public HourItemCollection SelectedHours 
		{
			get { return selectedItems;}
		}

		public MyDayCalendar()
		{
			InitializeComponent();

			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.ResizeRedraw, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);

			// init variables
			cellFormat = new CellFormat();
			hours = new HourItemCollection();
			selectedItems = new HourItemCollection();
			// add Morning Wordking time
			workTimes = new ArrayList();
			// Default periods run 8:00 to 12:00 and 13:00 to 17:00; the date part is ignored.
			WorkTime wt = new WorkTime();
			wt.StartTime = new DateTime(2003, 12,11, 8, 0,0);
			wt.EndTime = new DateTime(2003, 12,11, 12, 0,0);
			workTimes.Add(wt);
			// add Afternoon Wordking time
			WorkTime wt2 = new WorkTime();
			wt2.StartTime = new DateTime(2003, 12,11, 13, 0,0);
			wt2.EndTime = new DateTime(2003, 12,11, 17, 0,0);
			workTimes.Add(wt2);
		}
		public void Initialize(ICalendarDataAccess da)
		{
			// init variables
			this.m_oDataAccess =da;
			date = System.DateTime.Now;
			showDescription = true;
			this.AllowDrop = true;

			InitHoursCollection();
		}
		/// <summary>
		/// Rebuilds the hour rows, then marks each work period's rows as work hours and records
		/// where partial hours start or end.
		/// </summary>
		private void InitHoursCollection()
		{
			hours.Clear();
			int a, b;
			// 1) add all clander hours
				for(int i = 0; i < 24; i++)
				{
					// Hour is stored one-based (1 to 24), so a row's index is Hour - 1; the
					// mouse-move selection relies on this.
					a = i + 1;
					HourItem hour = new HourItem();
					hour.Hour = a;
					hours.Add(hour);
				}
			
			//  2) grey out Non-working times 
			//     use the minutes info from starting and ending times
				// -----
				//  8----12
				//   13---17
			for(int j = 0; j < workTimes.Count; j++)
			{
				bool fullDay;
				
				// Hours become row indexes; for 8:00 to 12:00, a = 7 and b = 11, so rows 7 to 10
				// (Hours 8 to 11) become work rows.
				a = ((WorkTime)workTimes[j]).StartTime.Hour -1;
				b = ((WorkTime)workTimes[j]).EndTime.Hour -1;
				fullDay = false;
				
				// An end before the start is clamped to the last row and flagged fullDay, which
				// later zeroes that row's StartMinute.
				if (b < a || b == 24)
				{
					b = 23;
					fullDay = true;
				}

				for (int _while = a; _while < b; _while++)
				{
					hours[_while].IsWorkHours = true;
					if (_while == a)
					{
						hours[_while].StartMinute = ((WorkTime)workTimes[j]).StartTime.Minute;
					}
				}

				// The end row stays non-work, and its StartMinute holds the end minute, which
				// DrawControl paints as work time above that offset.
				hours[b].IsWorkHours = false;
				if(fullDay)
				{
					hours[b].StartMinute = 0;
				}
				else
					hours[b].StartMinute = ((WorkTime)workTimes[j]).EndTime.Minute;
			}
		}       
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.Name = "MyDayCalendar";
			this.Size = new System.Drawing.Size(320, 240);
		}
		/// <summary>
		/// Width and height are reduced by one so the border drawn with DrawRectangle stays inside
		/// the client area.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			RectangleF drawRect = new RectangleF(0,0,
				ClientRectangle.Width -1, ClientRectangle.Height - 1);
			DrawControl(e.Graphics, drawRect);
		}
		/// <summary>
		/// Paints the background, header, one band per hour row, optional description boxes and the
		/// border, in that order so later layers overlap earlier ones.
		/// </summary>
		private void DrawControl(Graphics g, RectangleF rect)
		{
			// 1) Draw backrground
			using (Brush backBrush = new SolidBrush(this.BackColor))
				g.FillRectangle(backBrush, rect);

			// create a pen
			Pen drawingPen = new Pen(cellFormat.TitleBackColor);
			Brush fillingBrush = new SolidBrush(cellFormat.TitleBackColor);
			Brush fontBrush = new SolidBrush(cellFormat.TitleForeColor);


			// 2) Draw Header
			// init rect
			RectangleF headerRect = new RectangleF(rect.X, 
				rect.Y, 
				rect.Width, 
				headerHeight);

			// create string format
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			g.FillRectangle(fillingBrush, headerRect);
			g.DrawString(date.ToString("MMMM dd, yyyy"),
				cellFormat.TitleFont,
				fontBrush,
				headerRect,
				sf);
			fillingBrush.Dispose();
			fontBrush.Dispose();

			// 3) Draw lines
			// init rect
			RectangleF drawRect = new RectangleF(rect.X, 
				rect.Y + headerHeight, 
				rect.Width, 
				rect.Height -headerHeight - 1);
			int count = hours.Count;
			// Row height; e.g. a 240-pixel-high control gives (239 - 20 - 1) / 24, about 9.08
			// pixels.
			float posY = drawRect.Height / count;
			Brush fgBrush = new SolidBrush(Color.Black);


			sf.Alignment = StringAlignment.Near;
			sf.LineAlignment = StringAlignment.Near;

			float line_y = drawRect.Top;
			// Pixels per minute, used to place boundaries that fall partway through an hour.
			float minPosY = posY / 60;
			float startMinutePos = 0 ;

			string text = "";

			double number = 0;

			Brush selectionBrush = new SolidBrush(cellFormat.SelectionBackColor);
			Brush workDayBrush = new SolidBrush(cellFormat.WorkDayBackColor);
			Brush nonActiveBrush = new SolidBrush(cellFormat.NoActiveBackColor);

			// draw each line
			for (int i = 0; i < count; i++)
			{
				// The previous row's brush is disposed before a new one is chosen; the last one
				// outlives the loop and is reused or disposed after it.
				fgBrush.Dispose();
				// Selection overrides work shading.
				if (hours[i].Selected)
				{
					fgBrush = new SolidBrush(cellFormat.SelectionForeColor);
					g.FillRectangle(selectionBrush,
						rect.X, 
						line_y,
						rect.Width,
						posY - 1);
				}
				else  if (hours[i].IsWorkHours)
				{
					fgBrush = new SolidBrush(cellFormat.WorkDayForeColor);
					// A work row with a StartMinute has its non-work top part filled first; e.g.
					// with minPosY 0.15 and StartMinute 30, the split falls 4.5 pixels down.
					startMinutePos = minPosY * hours[i].StartMinute;
					if (startMinutePos > 0)
					{
						g.FillRectangle(nonActiveBrush,
							rect.X, 
							line_y,
							rect.Width,
							startMinutePos);

						g.FillRectangle(workDayBrush,
							rect.X, 
							line_y + startMinutePos,
							rect.Width,
							posY - 1 - startMinutePos);
					}					
					else
					{
						g.FillRectangle(workDayBrush,
							rect.X, 
							line_y,
							rect.Width,
							posY - 1);
					}
				}
				else
				{
					fgBrush = new SolidBrush(cellFormat.NoActiveForeColor);
					// A non-work row with a StartMinute is where a period ends mid-hour, so its
					// top part is painted as work time with work-day text color.
					startMinutePos = minPosY * hours[i].StartMinute;
					if (startMinutePos > 0)
					{
						fgBrush.Dispose();
						fgBrush = new SolidBrush(cellFormat.WorkDayForeColor);
						g.FillRectangle(workDayBrush,
							rect.X, 
							line_y,
							rect.Width,
							startMinutePos);
						g.FillRectangle(nonActiveBrush,
							rect.X, 
							line_y + startMinutePos,
							rect.Width,
							posY - 1- startMinutePos);
					}
					else
					{
						g.FillRectangle(nonActiveBrush,
							rect.X, 
							line_y,
							rect.Width,
							posY - 1);
					}
				}
				
				// draw text
				number = hours[i].Hour;

				// Labels use a 12-hour clock; 24 gives 24 / 12 = 2 > 1, so "12:00", while 12 gives
				// exactly 1 and stays "12:00". Only 1 and 13 get "am." or "pm.".
				if (number / 12 > 1)
					text = ((number- 12) + ":00");
				else
					text = (number + ":00");

				if (number == 1)
				{
					text += " am.";
				}
				if (number == 13)
				{
					text += " pm.";
				}

				g.DrawString(
					text,
					cellFormat.Font,
					fgBrush,
					rect.X,
					line_y,
					sf);


				line_y += posY;
			}
			// draw Descriptions
			selectionBrush.Dispose();
			workDayBrush.Dispose();
			nonActiveBrush.Dispose();


			Brush descBgBrush;
			float descWidth;
			int descCount;
			float descX, descY, descW, descH;
			WorkTime wtime;
			RectangleF dtRect;



			if (showDescription)
			{
				fgBrush.Dispose();
				fgBrush = new SolidBrush(Color.Black);
				descBgBrush = new SolidBrush(Color.FromArgb(100,Color.LightYellow));
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;

				descWidth = 50;
				descCount = workTimes.Count;
				// Boxes start 60 pixels from the left and end 10 pixels before the right edge;
				// they are skipped when that leaves a width of one pixel or less.
				descW = this.Width - descWidth - 20;
				descH = 0;

				if (descW > 1)
				{
					for (int i = 0; i < descCount; i++)
					{
						wtime = (WorkTime)workTimes[i];
						descX = descWidth + 10;
						// Top matches the row drawing; e.g. 8:00 with posY 9 gives 7 * 9 + 0 + 20
						// = 83, the top of row 7.
						descY = (wtime.StartTime.Hour -1) * posY + wtime.StartTime.Minute * minPosY + headerHeight;
						// Height is Duration multiplied by one row's height in pixels.
						descH = (float)wtime.Duration * posY;

						dtRect = new RectangleF(
							descX,
							descY,
							descW,
							descH);
						
						g.FillRectangle(descBgBrush,dtRect);
						g.DrawString(
							wtime.Description,
							cellFormat.Font,
							fgBrush,
							dtRect);

						g.DrawRectangle(
							drawingPen,
							Rectangle.Round(dtRect));
					}
				}
				descBgBrush.Dispose();
			}


			// draw border
			g.DrawRectangle(drawingPen, Rectangle.Round(rect));

			// depose objects
			drawingPen.Dispose();
			fgBrush.Dispose();
			sf.Dispose();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			
			if (e.Button == MouseButtons.Left)
			{
				// Capture keeps mouse moves coming to the control while dragging outside it.
				this.Capture = true;
				// get hour item
				HourItem hitem = GetItemAt(e.X, e.Y);
				// Clearing happens before the null check, so a click that hits no row just drops
				// the selection.
				ClearSelectedItems();

				if (hitem != null)
				{
					mouseDownItem = hitem;
					hitem.Selected = true;
					selectedItems.Add(hitem);
					this.Invalidate();
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
			
			if (this.Capture && mouseDownItem != null)
			{
				// get hour item
				HourItem hitem = GetItemAt(e.X, e.Y);

				if (hitem != null)
				{
					// Staying inside the same row skips re-selecting and repainting.
					if (hitem == mouseMoveItem)
						return ; // No more new line
					mouseMoveItem = hitem;

					ClearSelectedItems();

					int firstIndex, lastIndex;

					// Both directions give the same range; e.g. press on Hour 9 and move to Hour
					// 11 gives indexes 8 to 10 (Hours 9 to 11), and the reverse gives the same.
					if (mouseDownItem.Hour < hitem.Hour)
					{
						firstIndex = mouseDownItem.Hour - 1;
						lastIndex = hitem.Hour;
					}
					else
					{
						firstIndex = hitem.Hour -1;
						lastIndex = mouseDownItem.Hour;
					}

					// select items
					for (int i = firstIndex; i < lastIndex; i++)
					{
						hours[i].Selected = true;
						selectedItems.Add(hours[i]);

					}
					this.Invalidate();	
				}
			}			
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);

			// Releasing capture stops OnMouseMove from extending the selection.
			this.Capture = false;
			
		}

		protected override void OnDragEnter(DragEventArgs e)
		{
			base.OnDragEnter (e);
			this.AllowDrop =true;
			// Any dragged data is accepted as a copy.
			e.Effect = DragDropEffects.Copy;
		}

		protected override void OnDragDrop(DragEventArgs e)
		{
			base.OnDragDrop (e);
			
			if (myCellDragDrop != null)
			{
				// Init CellDrag event args
				CellDragEventArgs args = new CellDragEventArgs(
					DateTime.Now,
					DateTime.Now);
				// The handler gets a null sender, arguments built from the current time for both
				// values, and the original drag arguments.
				myCellDragDrop(null,args, e);		
			}
		}
		
		/// <summary>
		/// Walks the row bottoms from the header down and returns the first row whose bottom lies
		/// below y; x is ignored. A y inside the header yields the first row, and a y past the last
		/// row yields null. E.g. height 240 gives rows of 220 / 24, about 9.17 pixels, and y = 30
		/// falls in the second row (Hour 2).
		/// </summary>
		public HourItem GetItemAt(int x, int y)
		{
			int count = hours.Count;
			float posY = (this.ClientRectangle.Height - headerHeight) / count;
			float startY = this.headerHeight;
			
			for (int i = 0; i < count; i++)
			{
				startY += posY;
				//If we found
				if (y < startY)
					return hours[i];
			}

			return null;
		}
		public void ClearSelectedItems()
		{			
			int count = selectedItems.Count;
			// Each item's Selected flag is reset before the list is emptied, so painting stops
			// highlighting it.
			for (int i = 0; i < count; i++)
			{
				selectedItems[i].Selected = false;
			}

			selectedItems.Clear();
		}
	}
}
