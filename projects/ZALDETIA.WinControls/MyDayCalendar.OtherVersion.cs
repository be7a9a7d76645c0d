/*
 * A one-day calendar control that paints the date in a title bar above 24 equal hourly bars,
 * tinting the hours that fall in work periods and highlighting a range of hours picked with the
 * mouse. The constructor seeds two work periods and builds the hour items from them. The mouse
 * handlers set each item's Selected flag and keep the same items in a selection list, and the
 * painter reads the flags back. GetItemAt maps a y coordinate to an hour item by the same
 * row-height idea the painter uses, so the two must change together. A drop raises CellDragDrop
 * with the current time.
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

	public class MyDayCalendar : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components;

		private string dayID;
		private DateTime date;
		/// <summary>
		/// Holds 24 items in order; the item at index i has Hour i + 1, so code that goes from an
		/// hour to an index subtracts one.
		/// </summary>
		private HourItemCollection hours;
		/// <summary>
		/// Holds exactly the items whose Selected flag is set; ClearSelectedItems resets the flags
		/// and the list together so the two stay in step.
		/// </summary>
		private HourItemCollection selectedItems;
		/// <summary>
		/// Anchor of a drag selection, set on a left press that hits an hour.
		/// </summary>
		private HourItem mouseDownItem;
		/// <summary>
		/// Last item the drag reached, so moves within the same hour do no extra work.
		/// </summary>
		private HourItem mouseMoveItem;
		private CellFormat cellFormat;
		/// <summary>
		/// WorkTime objects; InitHoursCollection reads only their hour and minute, never their
		/// date.
		/// </summary>
		private ArrayList workTimes;
		private bool showDescription;
		/// <summary>
		/// Title bar height in pixels; both the painter and GetItemAt leave this space above the
		/// first hour.
		/// </summary>
		private float headerHeight = 20;
		
		[Category("DragDrop")]
		public event ZALDETIA.WinControls.Utils.CellDragEventHandler  CellDragDrop;

		#region constructor
		public MyDayCalendar()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			
			// init appropriate flags for custome paint 
			this.SetStyle( ControlStyles.UserPaint, true );
			// With all painting in WM_PAINT and double buffering, OnPaint draws the whole control
			// off screen, which avoids flicker, and ResizeRedraw repaints it on every resize.
			this.SetStyle( ControlStyles.AllPaintingInWmPaint, true );
			this.SetStyle( ControlStyles.ResizeRedraw, true );	
			this.SetStyle( ControlStyles.DoubleBuffer, true );
			
			// work time
			workTimes = new ArrayList();
			// Two default work periods, 8:00 to 12:00 and 13:00 to 17:00.
			WorkTime wt = new WorkTime();
			wt.StartTime = new DateTime(2003, 12, 11, 8, 0, 0);
			wt.EndTime = new DateTime(2003, 12, 11, 12, 0, 0);
			workTimes.Add( wt );
			wt = new WorkTime();
			wt.StartTime = new DateTime( 2003 , 12 , 11 , 13 , 0 , 0 );
			wt.EndTime = new DateTime( 2003 , 12 , 11 , 17 , 0 , 0 );
			workTimes.Add( wt );
			
			// current date time
			date = DateTime.Now;
			// Hours 
			hours = new HourItemCollection();
			// selected hour
			selectedItems = new HourItemCollection();
			// property for formatting this control
			cellFormat = new CellFormat();
			// description
			showDescription = true;

			this.AllowDrop = true;
			// Must come after workTimes is filled, since the hour items are marked from that list.
			InitHoursCollection();
		}
		#endregion

		#region override functions
		
		#region override painting functions
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
				
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// MyDayCalendar
			// 
			this.SuspendLayout();
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "MyDayCalendar";
			this.Size = new System.Drawing.Size(320, 240);
			this.ResumeLayout(false);

		}
		#endregion
	
		protected override void OnPaint(PaintEventArgs e)
		{
			// One pixel is taken off the width and height so the border drawn last stays inside
			// the client area.
			RectangleF rect = new RectangleF(0, 0, this.ClientRectangle.Width - 1, this.ClientRectangle.Height - 1);
			DrawControl( e.Graphics, rect );
		}
		#endregion

		#region mouse functions
		/// <summary>
		/// A left press captures the mouse, so moves keep arriving while the pointer is outside the
		/// control, and replaces the selection with the single hour under the pointer.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e )
		{
			base.OnMouseDown (e);
			
			if( e.Button == MouseButtons.Left )
			{
				// captrue mouse
				this.Capture = true;
				// get item at moused cick
				HourItem item = GetItemAt( e.X , e.Y);
				
				// clear selected item
				ClearSelectedItems();

				// item selected
				if( item  != null )
				{
					// item is not null
					mouseDownItem = item;
					item.Selected = true;
					selectedItems.Add( item );
					
					// redraw
					this.Invalidate();
				}
			}
		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);

			// captured = button is checked
			if( this.Capture && mouseDownItem != null )
			{
				HourItem item = GetItemAt( e.X , e.Y);
				
				if( item  != null ) // hour item is not null
				{ // check that item is not previous item
					if( item == mouseMoveItem ) 
					    return;

					mouseMoveItem = item;
					// clear previous selected items
					ClearSelectedItems();
					
					// calculate start and end hour
					int intStart , intEnd;
					// The range covers both the anchor and the current item, converted from
					// 1-based Hour to 0-based index; for example anchor Hour 3 and current Hour 6
					// give indices 2 to 5, which are Hours 3 to 6.
					if( mouseDownItem.Hour < item.Hour )
					{
						intStart = mouseDownItem.Hour - 1;
						intEnd = item.Hour;
					}
					else
					{
						intStart = item.Hour - 1;
						intEnd = mouseDownItem.Hour;
					}
					
					// select items from intStart to intEnd
					for( int i = intStart ; i < intEnd ; i++)
					{
						hours[i].Selected = true;
						selectedItems.Add( hours[i] );
					}

					// redraw
					this.Invalidate();
				}
			}
		}
		protected override void OnMouseUp(MouseEventArgs e )
		{
			base.OnMouseUp (e);
			
			// uncaputre mouse
			this.Capture = false;
		}
		#endregion

		#region drag and drop override functions
		protected override void OnDragEnter(DragEventArgs e)
		{
			base.OnDragEnter (e);

			this.AllowDrop = true;
			e.Effect = DragDropEffects.Copy;
		}
		protected override void OnDragDrop(DragEventArgs e)
		{
			base.OnDragDrop (e);
			
			// The event gets a null sender and DateTime.Now as both times wherever the drop lands;
			// the original DragEventArgs is passed as the third argument.
			if( CellDragDrop != null )
			{
				CellDragEventArgs ce = new CellDragEventArgs(DateTime.Now , DateTime.Now );
				CellDragDrop( null , ce , e );
			}
		}
		#endregion
		#endregion
		/*===================================================*/
		#region property and method to be write
		public bool ShowDescription
		{
			get{ return showDescription;}
			set
			{
				if( showDescription != value )
				{
					showDescription = value ;
					this.Invalidate();
				}
			}
		}
		
		public DateTime CurrentDate
		{
			get{ return date; }
			set
			{
				if( date != value )
				{
					date = value;
					this.Invalidate();
				}
			}
		}
		
		public string DayID
		{
			get{ return dayID;}
			set
			{
				// Every set, even with an unchanged id, rebuilds the hour items from workTimes and
				// repaints at once.
				dayID = value;
				// reset hour collection
				ClearSelectedItems();
				InitHoursCollection();
				this.Refresh();
			}
		}

		public ArrayList WorkTimes
		{
			get
			{
				return workTimes;
			}
			set
			{
				// A new list does not rebuild the hour items until DayID is set again, while the
				// description boxes read the list on every paint.
				workTimes = value;
			}
		}

		public HourItemCollection Hours
		{
			get{ return hours;}
		}
		
		public HourItemCollection SelectedHours
		{
			get{ return selectedItems;}
		}
		#endregion
		
		/*==================== internal function =============================*/
		private void InitHoursCollection()
		{ // clear all items
			// For each period the work items run from start hour minus 1 up to, but not including,
			// end hour minus 1; the first gets the start minute. The item at the end index is
			// marked as not work time and holds the end minute, e.g. 8:30 to 12:15 marks items 7
			// to 10, item 7 with StartMinute 30, and item 11 with StartMinute 15.
			hours.Clear();
			// add hour item to hours collection
			int hour , start , end; 
			for( int i = 0 ; i < 24 ; i++ )
			{
				hour = i + 1 ;
				HourItem item = new HourItem();
				item.Hour = hour;
				hours.Add( item );
			}
			// mark hours that belong to work time
			for( int i = 0 ; i < workTimes.Count ; i++ )
			{
				start = ((WorkTime) workTimes[i]).StartTime.Hour - 1;
				end = ((WorkTime) workTimes[i]).EndTime.Hour - 1;
				if( start < 0 ) start = 0;
				// check end is 00 hrs or 24 hrs
				bool invisibleEndHour = false;
				// An end index below the start, e.g. a period ending in the 0 hour whose index is
				// -1, is moved to the last item, 23, which then gets no end minute.
				if( end < start || end == 24 )
				{
					end = 23;
					invisibleEndHour = true;
				}
				for( int j = start ; j < end ; j++ )
				{
					hours[j].IsWorkHours = true;
					if( j == start )
					{	// draw from start minute
						hours[j].StartMinute = ((WorkTime) (workTimes[i])).StartTime.Minute;
					}
				}
				
				// The painter draws a non-work item that has a StartMinute in work color down to
				// that minute, so the end hour shows the work part before the end minute.
				hours[end].IsWorkHours = false;
				// check end is 00 hrs or 24 hrs
				if( invisibleEndHour )
				{
					hours[end].StartMinute = 0;
				}
				else
				{	// draw until end minute
					hours[end].StartMinute = ((WorkTime) (workTimes[i])).EndTime.Minute;
				}
			}
		}

		/// <summary>
		/// Paints the background and the title with the date, then one bar per hour item, then,
		/// while showDescription is set, a translucent box with each work period's description, and
		/// finally the border.
		/// </summary>
		private void DrawControl( Graphics g , RectangleF rect )
		{
			// fill background
			using( Brush backBrush = new SolidBrush(this.BackColor) )
				g.FillRectangle( backBrush , rect );
			// pen for border
			Pen pen = new Pen(cellFormat.TitleBackColor);
			// brush for header
			Brush notWorkTimeBrush = new SolidBrush(cellFormat.TitleBackColor);
			Brush titleBrush = new SolidBrush(cellFormat.TitleForeColor);
			
			// draw header text
			RectangleF headerRect = new RectangleF( rect.X , rect.Y , rect.Width , headerHeight );
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;
			g.FillRectangle( notWorkTimeBrush , headerRect );
			g.DrawString( date.ToString("MMMM dd, yyyy") ,cellFormat.TitleFont , titleBrush , headerRect , sf );
			notWorkTimeBrush.Dispose();
			titleBrush.Dispose();
			
			// draw body
			RectangleF bodyRect = new RectangleF( rect.X , rect.Y + headerHeight , rect.Width , rect.Height - headerHeight - 1);
			int hoursCount = hours.Count;
			// Row height; for a control 240 pixels high the rect is 239, the body 218, each of 24
			// rows about 9.08 pixels, and pixelPerMinute about 0.15.
			float textHeight = bodyRect.Height / hoursCount ;
			Brush hourBrush = new SolidBrush( Color.Black );
			sf.Alignment = StringAlignment.Near ;
			sf.LineAlignment = StringAlignment.Near;
			float topY = bodyRect.Top ;
			// believe that 1 minute = ? pixel
			float pixelPerMinute = textHeight / 60;
			float workStartY ;
			string hourString = "";
			double hour = 0;
			
			Brush selectionBrush = new SolidBrush(cellFormat.SelectionBackColor);
			Brush workTimeBrush = new SolidBrush(cellFormat.WorkDayBackColor);
			Brush fillDoneBrush = new SolidBrush(cellFormat.NoActiveBackColor);
			
			// draw hourly bars 
			for( int i = 0 ; i < hoursCount ; i++ )
			{
				// The text brush is remade for each row to suit its state, so the one from the
				// previous row is disposed first; the last one is disposed at the end.
				hourBrush.Dispose();
				// Selection takes precedence over work status, so a selected work hour shows only
				// the selection colors.
				if(hours[i].Selected)
				{
					hourBrush = new SolidBrush(cellFormat.SelectionForeColor);
					g.FillRectangle( selectionBrush ,
						rect.X , topY , rect.Width , textHeight -1 );
				}
				else if( hours[i].IsWorkHours )
				{
					hourBrush = new SolidBrush(cellFormat.WorkDayForeColor);
					// A work hour that starts part way, e.g. StartMinute 30, is painted in the
					// non-work color down to that minute and in the work color below it.
					workStartY = pixelPerMinute * hours[i].StartMinute ;
					if( workStartY > 0)
					{
						g.FillRectangle( fillDoneBrush,
							rect.X , topY ,  rect.Width , workStartY );
						g.FillRectangle( workTimeBrush ,
							rect.X , topY + workStartY , rect.Width , textHeight -1 - workStartY );
					}
					else
					{
						g.FillRectangle( workTimeBrush ,
							rect.X , topY , rect.Width , textHeight -1);
					}
				}
				else
				{	
					hourBrush = new SolidBrush(cellFormat.NoActiveForeColor);
					workStartY = pixelPerMinute * hours[i].StartMinute ;
					// A non-work item with a StartMinute is the end hour of a period: work color
					// above the minute, non-work below, and its label in the work text color.
					if( workStartY > 0)
					{	
						hourBrush.Dispose();
						hourBrush = new SolidBrush(cellFormat.WorkDayForeColor);
						g.FillRectangle( workTimeBrush ,
							rect.X , topY , rect.Width , workStartY );
						g.FillRectangle( fillDoneBrush ,
							rect.X , topY + workStartY ,  rect.Width , textHeight -1 - workStartY );
					}
					else
					{	
						g.FillRectangle( fillDoneBrush ,
							rect.X , topY , rect.Width , textHeight -1 );
					}
				}
				// draw text
				hour = hours[i].Hour ;
				// The double division puts hours above 12 on a 12-hour clock: 13 shows 1:00 and 24
				// shows 12:00, while 12 stays 12:00 because 12 / 12 is not greater than 1.
				if((hour / 12) > 1)
				{
					hourString = (hour - 12).ToString() + ":00" ;
				}
				else
				{
					hourString = hour.ToString() + ":00" ;
				}

				// Only the first morning row and the first afternoon row carry the am. and pm.
				// labels.
				if( hour == 1 )	hourString += " am.";
				if( hour == (12 + 1) ) hourString += " pm." ;
				
				g.DrawString( hourString , cellFormat.Font , hourBrush , rect.X , topY , sf );
				
				topY += textHeight;
			}
			selectionBrush.Dispose();
			workTimeBrush.Dispose();
			fillDoneBrush.Dispose();
			
			// draw text to describe work time or dose task
			if( showDescription )
			{
				hourBrush.Dispose();
				hourBrush = new SolidBrush( Color.Black );
				Brush workTimeDescriptionBoxBrush = new SolidBrush(Color.FromArgb(100 ,Color.LightYellow)) ; 
				
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				
				float descHourWidth = 50;
				// get number of description box is
				int descBoxCount = workTimes.Count;
				// Boxes start 60 pixels from the left and stop 20 pixels short of the right edge;
				// on a narrower control none are drawn.
				float descWidth = this.Width - descHourWidth - 20; 
				float descHourHeight = 0;
				
				if( descWidth > 1 )
				{
					// draw description of work times
					for( int i = 0 ; i < descBoxCount ; i++ )
					{
						WorkTime wt = (WorkTime)workTimes[i] ;
						float descX = descHourWidth + 10;
						// The box top follows the period start: whole hours before it in rows,
						// plus its minutes, plus the title bar; 8:00 with 9.08-pixel rows is at 7
						// × 9.08 + 20, about 83.6, and its height is Duration rows.
						float descY = (wt.StartTime.Hour - 1 ) * textHeight + wt.StartTime.Minute * pixelPerMinute + headerHeight;
						descHourHeight = wt.Duration * textHeight; 
						
						RectangleF descRect = new RectangleF( descX , descY , descWidth , descHourHeight);

						g.FillRectangle( workTimeDescriptionBoxBrush , descRect  );
						g.DrawString( wt.Description , 
							cellFormat.Font , hourBrush , descRect );
						g.DrawRectangle( pen , Rectangle.Round(descRect));
					}
				}
				
				workTimeDescriptionBoxBrush.Dispose();
			}
			// border
			g.DrawRectangle( pen , Rectangle.Round( rect ) );
			pen.Dispose();
			hourBrush.Dispose();
			sf.Dispose();
		}
		/// <summary>
		/// Walks rows of equal height below the title bar and returns the first row whose bottom
		/// lies below y; a y inside the title bar gives the first item and a y past the last row
		/// gives null.
		/// </summary>
		public HourItem GetItemAt( int x , int y)
		{
			int hoursCount = hours.Count;
			float textHeight = (this.ClientRectangle.Height - this.headerHeight) / hoursCount ;
			float  Y = this.headerHeight;
			for( int i = 0 ; i < hoursCount ; i++ )
			{
				Y += textHeight;
				if( y < Y)
				{
					return hours[i];
				}
			}
			return null;
		}
		public void ClearSelectedItems()
		{
			// The hour items stay in hours; only their flags and this list are reset.
			int count = selectedItems.Count;
			for( int i = 0 ; i < count ; i++ )
			{
				selectedItems[i].Selected = false;
			}
			selectedItems.Clear();
		}
	}
}
