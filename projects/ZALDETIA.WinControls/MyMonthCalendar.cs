/*
 * A month calendar control made of 42 child Cell controls in six rows of seven, under a painted
 * month title and a weekday header. Cells raise their own mouse, key, drag and selection events,
 * and the handlers here follow the Shift key and a start cell to build range selections, keep
 * selectedCells, and raise the control's own events for them. Cell bounds, dates and stored day
 * data are set on the first paint after construction or a resize, through the isInit flag, because
 * layout needs the painted size. Day data comes from the data access object passed to Initialize,
 * and the update methods save changed days back through it.
 */
namespace ZALDETIA.WinControls
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	
	using ZALDETIA.WinControls.Component;

    public class MyMonthCalendar : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Any date in the month shown; only its year and month place the days.
        /// </summary>
        private DateTime currentMonth;
        /// <summary>
        /// True until the next paint lays out and fills the cells; OnResize sets it again.
        /// </summary>
        private bool isInit;
        private Color backColor;
        private Color foreColor;
        private Color gridColor;
        private Font font;
        private CellCollection days;
        private CellCollection selectedCells;
        private CellFormat cellFormat;
        /// <summary>
        /// Follows the last key event from any cell; it decides whether a mouse down extends a
        /// range.
        /// </summary>
        private bool pressShift;
        private System.ComponentModel.Container components;

        #region constructor

        public MyMonthCalendar()
        {
            isInit = true;
            pressShift = false;
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // init appropriate flags for custome paint 
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.ResizeRedraw, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);

            // current month
            currentMonth = DateTime.Today;
            // back color month
            backColor = Color.Silver;
            // color of border of cell 
            foreColor = Color.Black;
            gridColor = Color.White;

            // Owned by this control: the Font setter stores its own copy and Dispose releases it.
            font = new Font("Tahoma", 8.5f);

            // rows and cols are field initializers, which run before this constructor body, so
            // InitCell builds 6 × 7 = 42 cells.
            InitCell();

            selectedCells = new CellCollection();
        }

        #endregion

        #region init

        /// <summary>
        /// Creates the shared CellFormat, then each cell with its position in days as CellIndex,
        /// wires it to this control's handlers and adds it as a child control; SelectCell relies on
        /// CellIndex matching the position in days.
        /// </summary>
        private void InitCell()
        {
            cellFormat = new CellFormat();
            cellFormat.CellFormatChanged += new EventHandler(OnCellFormatChanged);


            EventHandler onCellAfterSelect = new EventHandler(OnCellAfterSelected);
            EventHandler onCellDoubleClicked = new EventHandler(OnCellDoubleClicked);
            MouseEventHandler onCellMouseDown = new MouseEventHandler(OnCellMouseDown);
            MouseEventHandler onCellMouseUp = new MouseEventHandler(OnCellMouseUp);
            KeyEventHandler onCellKeyDown = new KeyEventHandler(OnCellKeyDown);
            KeyEventHandler onCellKeyUp = new KeyEventHandler(OnCellKeyUp);

            IconMouseEventHandler onIconMouseDown = new IconMouseEventHandler(OnIconMouseDown);
            DragEventHandler onCellDragEnter = new DragEventHandler(OnCellDragEnter);
            DragEventHandler onCellDragDrop = new DragEventHandler(OnCellDragDrop);
            days = new CellCollection();
            int size = rows * cols;
            for (int i = 0; i < size; i++)
            {
                Cell cell = new Cell(cellFormat);
                cell.CellIndex = i;
                cell.AfterSelected += onCellAfterSelect;
                cell.CellDoubleClick += onCellDoubleClicked;
                cell.CellClick += new EventHandler(OnCellClicked);
                cell.CellShiftClick += new ShiftMouseEventHandler(OnCellShiftClicked);
                cell.CellMouseDown += onCellMouseDown;
                cell.CellMouseUp += onCellMouseUp;
                cell.KeyDown += onCellKeyDown;
                cell.KeyUp += onCellKeyUp;
                cell.IconMouseDown += onIconMouseDown;
                cell.DragEnter += onCellDragEnter;
                cell.CellDragDrop += onCellDragDrop;
                cell.CellShiftDoubleClick += new ShiftMouseEventHandler(OnCellShiftDoubleClicked);

                days.Add(cell);
                this.Controls.Add(cell);
            }

        }
        #endregion

        #region override painting functions
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                if (font != null)
                {
                    font.Dispose();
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
            // 
            // MyMonthCalendar
            // 
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "MyMonthCalendar";
            this.ResumeLayout(false);

        }
        #endregion

        protected override void OnPaint(PaintEventArgs e)
        {
            Rectangle rect = new Rectangle(0, 0, this.ClientRectangle.Width - 1, this.ClientRectangle.Height - 1);
            DrawControl(e.Graphics, rect);
        }
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Marks the layout stale and repaints at once, so DrawControl lays the cells out again
            // for the new size.
            isInit = true;
            this.Refresh();
        }
        #endregion

        #region global drawing functions
        int headerHeight = 20;
        float dayHeaderHeight = 16f;	// height = 16
        int rows = 6;
        int cols = 7;

        /// <summary>
        /// Draw this calendar
        /// </summary>
        /// <param name="g">Graphic object from OnPaint event</param>
        /// <param name="rect">rectangle to draw</param>
        private void DrawControl(Graphics g, Rectangle rect)
        {
            Pen gridPen = new Pen(gridColor);
            // draw header
            Rectangle rectHeader = new Rectangle(rect.X, rect.Y, rect.Width, headerHeight);	// height = 20
            DrawHeader(g, rectHeader);

            // draw day header
            Rectangle bodyRect = new Rectangle(rect.X, rect.Y + headerHeight + 1, rect.Width - 2, rect.Height - headerHeight - 1);
            DrawDaysHeader(g, bodyRect, dayHeaderHeight);

            // draw cells
            // adjust day header
            Rectangle daysRect = new Rectangle(bodyRect.X + 1, bodyRect.Y + (int)dayHeaderHeight + 4, bodyRect.Width, bodyRect.Height - (int)dayHeaderHeight - 4);

            // Cells are child controls that draw themselves; here they only get bounds, dates and
            // day data, once per isInit. Invalidating the body queues another paint, which skips
            // this block.
            if (isInit)
            {
                SetCellLocation(daysRect);
                SetCellDateTime();
                LoadCalendarDays();
                isInit = false;
                this.Invalidate(bodyRect);
            }
            gridPen.Dispose();
        }
        /// <summary>
        /// Draw header
        /// </summary>
        /// <param name="g">graphics</param>
        /// <param name="rect">rectangle of header to be paint</param>
        private void DrawHeader(Graphics g, Rectangle rect)
        {
            Brush backBrush = new SolidBrush(cellFormat.TitleBackColor);
            Pen gridPen = new Pen(gridColor);
            Brush fontBrush = new SolidBrush(cellFormat.TitleForeColor);

            // draw my header
            g.FillRectangle(backBrush, rect);
            g.DrawRectangle(gridPen, rect);

            // drawing text
            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Center;
            g.DrawString(currentMonth.ToString("MMMM, yyyy"), cellFormat.TitleFont, fontBrush, rect, sf);

            sf.Dispose();
            fontBrush.Dispose();
            backBrush.Dispose();
            gridPen.Dispose();
        }
        /// <summary>
        /// Draw header of day 0-6
        /// </summary>
        /// <param name="g">Graphics</param>
        /// <param name="bodyRect">rectangle to be draw</param>
        /// <param name="dayHeaderHeight">height of day header</param>
        private void DrawDaysHeader(Graphics g, Rectangle bodyRect, float dayHeaderHeight)
        {
            // Each column is a seventh of the body width plus a one-pixel gap per column, the same
            // spacing SetCellLocation uses for the cells.
            float daysWidth = bodyRect.Width / 7.0f;
            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Center;
            Brush fontBrush = new SolidBrush(foreColor);
            Brush backBrush = new SolidBrush(backColor);
            Pen gridPen = new Pen(gridColor);
            string str;
            RectangleF daysRect;

            for (int i = 0; i < 7; i++)
            {
                daysRect = new RectangleF(bodyRect.X + daysWidth * i + i - 1,
                    bodyRect.Y, daysWidth, dayHeaderHeight);
                g.FillRectangle(backBrush, daysRect);
                // Names come from DayOfWeek by value, so the columns run Sunday to Saturday and
                // show the enum names.
                str = Enum.GetName(typeof(DayOfWeek), i);
                g.DrawString(str, font, fontBrush, daysRect, sf);
                g.DrawLine(gridPen, daysRect.Right, daysRect.Y, daysRect.Right, daysRect.Y + dayHeaderHeight);
            }
            // A thicker line under the weekday names separates them from the cells.
            gridPen.Width = 3;
            g.DrawLine(gridPen, bodyRect.Left, bodyRect.Bottom, bodyRect.Right, bodyRect.Bottom);
            gridPen.Dispose();
            sf.Dispose();
            fontBrush.Dispose();
            backBrush.Dispose();
        }
        /// <summary>
        /// Set location of days cell
        /// </summary>
        /// <param name="rect">rectangle to be cut</param>
        private void SetCellLocation(Rectangle rect)
        {
            // Integer division leaves any spare pixels at the right and bottom; a 300-pixel width
            // gives 42-pixel cells, and with the one-pixel gap per column and the one-pixel shift,
            // the cell in column 2 starts at x + 85.
            int cellWidth = rect.Width / cols;	// 7
            int cellHeight = rect.Height / rows;	// 6
            int cellCount = cols * rows;
            int row = 0;
            int col = 0;
            for (int i = 0; i < cellCount; i++)
            {
                Rectangle daysRect = new Rectangle(
                    rect.X + col * cellWidth + col - 1,
                    rect.Y + row * cellHeight + row - 1, cellWidth, cellHeight);
                days[i].Bounds = daysRect;
                col++;
                if (col == 7)
                {
                    row++;
                    col = 0;
                }
            }
        }
        /// <summary>
        /// Fills the 42 cells from the Sunday of the week that holds the 1st: earlier days are
        /// locked, the month's days follow unlocked, and days after the last are locked. Images and
        /// text are cleared first so LoadCalendarDays adds fresh ones.
        /// </summary>
        private void SetCellDateTime()
        {
            DateTime firstDayOfMonth = new DateTime(currentMonth.Year, currentMonth.Month, 1);
            DateTime lastDayOfMonth = new DateTime(currentMonth.Year, currentMonth.Month, DateTime.DaysInMonth(currentMonth.Year, currentMonth.Month));

            // The enum's hash code is its integer value, Sunday 0 to Saturday 6, which is the
            // number of leading cells from the previous month.
            int firstDayOfWeek = firstDayOfMonth.DayOfWeek.GetHashCode();
            TimeSpan timeSpanBetween2Day = lastDayOfMonth.Subtract(firstDayOfMonth);
            int diffDay = timeSpanBetween2Day.Days;

            int cellCount = cols * rows;
            // count date of this month day
            int thisMonthDayCount = 0;
            for (int i = 0; i < cellCount; i++)
            {
                days[i].Images.Clear();
                days[i].Text = "";
                // Past the month, firstDayOfWeek - i is negative, so the subtraction moves
                // forward; for a 30-day month starting on Wednesday (3), cells 3 to 32 hold the
                // 1st to the 30th and cell 33 is the 1st plus 30 days.
                if (i < firstDayOfWeek || thisMonthDayCount > diffDay)
                {
                    days[i].CellDate = firstDayOfMonth.Subtract(new TimeSpan(firstDayOfWeek - i, 0, 0, 0));
                    days[i].Locked = true;
                }
                else
                {
                    days[i].CellDate = firstDayOfMonth.AddDays(thisMonthDayCount);
                    days[i].Locked = false;
                    thisMonthDayCount++;
                }
            }
        }
        #endregion
        /*================================================*/
        #region all protected override functions
        #region other functions
        /// <summary>
        /// unselect cells
        /// </summary>
        private void UnSelectedAllCells()
        {
            // SelectedShift is reset on all 42 cells, but Selected is cleared only on the cells in
            // selectedCells before the list is emptied.
            this.SuspendLayout();
            for (int i = 0; i < days.Count; i++)
            {
                days[i].SelectedShift = -1;
            }
            for (int i = 0; i < selectedCells.Count; i++)
            {
                selectedCells[i].Selected = false;
                selectedCells[i].Invalidate();
            }
            selectedCells.Clear();
            this.ResumeLayout(true);
        }
        /// <summary>
        /// SelectCell between from & to cell
        /// </summary>
        /// <param name="from">start cell</param>
        /// <param name="to">end cell</param>
        private void SelectCell(Cell from, Cell to)
        {
            // Walks by CellIndex, so from must not come after to. Cells are not added to
            // selectedCells here; only OnCellAfterSelected adds them, when a cell raises
            // AfterSelected.
            for (int i = from.CellIndex; i <= to.CellIndex; i++)
            {
                days[i].Selected = true;
                days[i].Invalidate();
            }

            OnAfterSelected();
        }

		public event EventHandler DateClicked;
		public event EventHandler AfterDateSelected;
		protected void OnCellAfterSelected( object sender , EventArgs e)
		{
			// In selectMode a cell joins the running selection at most once; otherwise it replaces
			// the whole selection and AfterDateSelected is raised.
			Cell cell = (Cell)sender ;
			if( selectMode )
			{
				if( !selectedCells.Contains( cell ) )
				{
					selectedCells.Add( cell );
					
				}
			}
			else
			{
				UnSelectedAllCells();
				selectedCells.Add( cell );
				
				OnAfterSelected();
			}
		}
        


        protected void OnCellClicked(object sender, EventArgs e)
        {
            if( DateClicked != null)
            {
                DateClicked( sender , e );
            }
        }
		
		public event ShiftMouseEventHandler DateShiftClicked;
		protected void OnCellShiftClicked( Cell sender , Shift shift , EventArgs e)
		{
			if( DateShiftClicked != null)
			{
				DateShiftClicked( sender , shift , e);
			}
		}

		public event EventHandler DateDoubleClicked; 
		
		protected void OnCellDoubleClicked(object sender, EventArgs e)
		{

			if( DateDoubleClicked != null)
			{
				DateDoubleClicked( sender , e );
			}

		}

		public event MouseEventHandler DateMouseDown;
		
		private bool selectMode;
		private Cell startSelectCell;
		protected void OnCellMouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			Cell cell = (Cell)sender;
			// With Shift held the selection is rebuilt as the range between the start cell and
			// this one; without Shift this cell becomes the start cell of later ranges.
			if( pressShift )
			{
				selectMode = true;
				// Only the first Shift-click without an earlier plain click sets the start here.
				if( startSelectCell == null )
				{
					startSelectCell = cell;
				}

				UnSelectedAllCells();
				// Dates rise with CellIndex across the grid, so ordering by date also orders
				// SelectCell's indices; equal dates take the second branch.
				if( cell.CellDate.CompareTo(startSelectCell.CellDate) > 0)
				{
					SelectCell( startSelectCell , cell );
				}
				else
				{
					SelectCell( cell , startSelectCell );
				}
			}
			else
			{
				startSelectCell = cell;
				// selectMode is false while Selected is set and true afterwards, so if the cell
				// raises AfterSelected during that assignment, OnCellAfterSelected replaces the
				// selection with this cell and later range cells are added to it.
				selectMode = false;
				cell.Selected = true;
				cell.Invalidate();
				selectMode = true;
			}

			if( DateMouseDown != null )
			{
				DateMouseDown( cell , e );
			}
		}
		protected void OnCellMouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
		}

		protected void OnCellKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// True only while the latest key down from a cell had Shift; any key up clears it.
			pressShift = e.Shift ;
		}
		protected void OnCellKeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			pressShift = false;
		}
		#region CellStyle change event

		public event EventHandler CellFormatChanged;
		protected void OnCellFormatChanged( object sender , EventArgs e )
		{
			// Repaints this control before forwarding the change to listeners.
			this.Invalidate();
			if( CellFormatChanged != null )
			{
				CellFormatChanged( sender , e );
			}
		}
		#endregion

		#region Icon in cell mouse down event
		public event IconMouseEventHandler IconMouseDown;
		protected void OnIconMouseDown( Cell cell , string iconKey , MouseEventArgs e)
		{
		    if( IconMouseDown != null )
			{
				IconMouseDown( cell , iconKey , e );
			}
		}
		#endregion

		#region Cell drag and drop mouse event
		public event DragEventHandler CellDragDrop;
		 
		protected void OnCellDragEnter (object data, DragEventArgs e )
		{
			this.AllowDrop= true;
			// Accepts any drop effect the source offers.
			e.Effect = DragDropEffects.All ;
		}
		protected void OnCellDragDrop( object data , DragEventArgs e )
		{
			if( CellDragDrop != null )
			{
				CellDragDrop( data , e );
			}
		}	
		#endregion
		#endregion
		/// <summary>
		/// The sender of AfterDateSelected is a DateTime array of the selected dates in selection
		/// order, not the control, so handlers must cast it; nothing is built when no handler is
		/// attached.
		/// </summary>
		protected void OnAfterSelected()
		{
			if( AfterDateSelected != null )
			{
				int count = selectedCells.Count ;
				DateTime[] selectedDates = new DateTime[count];

				for( int i = 0 ; i < count ; i++ )
				{
					selectedDates[i] = selectedCells[i].CellDate;
				}
				AfterDateSelected( selectedDates , EventArgs.Empty);
			}
		}
		#endregion

		#region property and method
		public CellCollection Days
		{
			get{ return days; }
			set
			{
				// Only stores the collection and repaints; the child controls and event wiring
				// stay as InitCell set them.
				days = value;
				this.Refresh();
			}
		}
		public CellCollection SelectedCells
		{
			get{ return selectedCells; }
			set
			{
				if( selectedCells != value )
				{
					selectedCells = value ;
					this.Invalidate( true );
				}
			}
		}
		public CellFormat CalendarStyle
		{
			get{ return cellFormat;}
			set
			{
				if( cellFormat != value )
				{
					// Moves the CellFormatChanged subscription from the old format to the new one,
					// so edits to the new format keep causing a repaint; removal works with a new
					// delegate because delegates compare by target and method.
					cellFormat.CellFormatChanged -= new EventHandler(OnCellFormatChanged);
					cellFormat = value ;
					cellFormat.CellFormatChanged += new EventHandler(OnCellFormatChanged);
					// Every cell gets the same format object, so its changes show on all cells.
					for (int i = 0; i < days.Count; i++)
						days[i].CellFormat = value;
					this.Invalidate( true );
				}
			}
		}
		public override Color BackColor
		{
			get
			{
				return backColor ;
			}
			set
			{
				// The color is kept in a field for the weekday header; OnStyleChanged is raised in
				// place of the base property's change.
				if( backColor != value )
				{
					backColor = value;
					
					this.OnStyleChanged( EventArgs.Empty );
				}
			}
		}
		public override Color ForeColor
		{
			get{ return foreColor ;}
			set
			{
				if( foreColor != value)
				{
					foreColor = value; 
					
					this.OnStyleChanged( EventArgs.Empty );
				}
			}
		}
		public Color GridColor
		{
			get { return gridColor ; }
			set
			{
				if( gridColor != value )
				{
					gridColor = value ;
					
					this.OnStyleChanged( EventArgs.Empty);
				}
			}
		}
		public override Font Font
		{
			get { return font ?? base.Font; }
			set
			{
				// The control keeps its own copy and disposes the previous one, so the caller
				// still owns the font it passed in.
				if( font != value )
				{
					Font oldFont = font;
					font = new Font( value.FontFamily , value.Size , value.Style);
					if( oldFont != null ) oldFont.Dispose();
					this.OnStyleChanged( EventArgs.Empty );
				}
			}
		}
		public DateTime CurrentMonth
		{
			get { return currentMonth ;}
			set
			{
				if( currentMonth != value )
				{
					// Changing the month redates the cells, which clears their images and text,
					// but does not reload stored day data; RefreshCalendar does both.
					pressShift = false;
					currentMonth = value ;
					SetCellDateTime();
					this.Invalidate( true );
					
				}
			}
		}

		#endregion

		#region work calendar days (the members MonthCalendarControl calls, from the other copy of this class)
		public event ShiftMouseEventHandler DateShiftDoubleClicked;
		public event ZALDETIA.WinControls.Utils.CellDragEventHandler CellDragDrop2;
		/// <summary>
		/// Set by Initialize; while it is null LoadCalendarDays loads nothing.
		/// </summary>
		private Data.ICalendarDataAccess dataAccess;
		private Data.Branch currentBranch;
		private ImageList icons;

		protected void OnCellShiftDoubleClicked( Cell sender , Shift shift , EventArgs e)
		{
			if( DateShiftDoubleClicked != null )
				DateShiftDoubleClicked( sender , shift , e );
		}
		/// <summary>
		/// Must be called before the update methods, which use the data access without a null
		/// check.
		/// </summary>
		public void Initialize( Data.ICalendarDataAccess da ) { dataAccess = da; }
		public void InitializeCalendarStyle( CellFormat format )
		{
			CalendarStyle = format;
			this.Invalidate( true );
		}
		public void SetIconImages( ImageList icons ) { this.icons = icons; }
		public void SetCurrentBranch( Data.Branch branch ) { currentBranch = branch; }
		/// <summary>
		/// Only stores the date; cells change at RefreshCalendar or at the next layout.
		/// </summary>
		public void SetCurrentDate( DateTime date ) { currentMonth = date; }
		public void RefreshCalendar()
		{
			SetCellDateTime();
			LoadCalendarDays();
			this.Invalidate( true );
		}
		/// <summary>
		/// Each day shows the branch's stored day; without one (or without a branch) a new day of
		/// the weekday's preset type, else Saturday and Sunday are weekend days. Holiday, notes and
		/// shift icons are images 0, 1 and 2 of the icon list, as the IconTypes order.
		/// </summary>
		private void LoadCalendarDays()
		{
			if( dataAccess == null )
				return;
			for( int i = 0 ; i < days.Count ; i++ )
			{
				DateTime date = days[i].CellDate;
				// The stored day is looked up only when a branch is set; otherwise every cell gets
				// a new day.
				Data.CalendarDay day = currentBranch == null ? null : dataAccess.GetWorkCalendarDay( currentBranch.ID , date , true );
				if( day == null )
				{
					Data.CalendarDay preset = dataAccess.GetPresetDayOfWeek( (int)date.DayOfWeek );
					day = new Data.CalendarDay();
					if( preset != null )
						day.Type = preset.Type;
					else if( date.DayOfWeek == DayOfWeek.Saturday || date.DayOfWeek == DayOfWeek.Sunday )
						day.Type = Data.CalendarDayType.Weekend;
					day.Day = date.Day;
					day.Month = date.Month;
					day.Year = date.Year;
					if( currentBranch != null )
						day.BranchID = currentBranch.ID;
				}
				// The cell keeps the CalendarDay object so the update methods can change it and
				// save it.
				days[i].CellType = day.Type;
				days[i].Notes = day.Notes == null ? "" : day.Notes;
				days[i].Text = day.Description == null ? "" : day.Description;
				days[i].CalendarDayObject = day;
				days[i].Shifts = day.Shifts;
				if( day.Type == Data.CalendarDayType.Holiday )
					AddIcon( days[i] , Data.IconTypes.Holiday );
				// Notes of only whitespace add no icon.
				if( days[i].Notes.Trim() != "" )
					AddIcon( days[i] , Data.IconTypes.Notes );
				if( day.Shifts != null && day.Shifts.Count > 0 )
					AddIcon( days[i] , Data.IconTypes.HasShift );
			}
		}
		private void AddIcon( Cell cell , Data.IconTypes type )
		{
			// Images are keyed by the IconTypes name, so each type is added at most once per cell;
			// the image comes from the list given to SetIconImages, which must be set first.
			if( !cell.Images.ContainsKey( type.ToString() ) )
			{
				cell.Images.Add( type.ToString() , icons.Images[(int)type] );
				cell.Invalidate( true );
			}
		}
		public void AddIconToSelectedCells( Data.IconTypes type )
		{
			for( int i = 0 ; i < selectedCells.Count ; i++ )
				AddIcon( selectedCells[i] , type );
		}
		public void RemoveIconFromSelectedCells( Data.IconTypes type )
		{
			for( int i = 0 ; i < selectedCells.Count ; i++ )
			{
				selectedCells[i].Images.Remove( type.ToString() );
				selectedCells[i].Invalidate( true );
			}
		}
		/// <summary>
		/// Each selected day is saved with the new type, and the holiday icon follows the type.
		/// </summary>
		public void UpdateCalendarDayTypeOnSelectedCells( Data.CalendarDayType type )
		{
			for( int i = 0 ; i < selectedCells.Count ; i++ )
			{
				selectedCells[i].CalendarDayObject.Type = type;
				dataAccess.SaveWorkCalendarDay( selectedCells[i].CalendarDayObject );
				selectedCells[i].CellType = type;
				if( type == Data.CalendarDayType.Holiday )
					AddIcon( selectedCells[i] , Data.IconTypes.Holiday );
				else
					selectedCells[i].Images.Remove( Data.IconTypes.Holiday.ToString() );
				selectedCells[i].Invalidate( true );
			}
		}
		public Cell GetFirstSelectedCell()
		{
			// The first cell in the order they were added to the selection, not necessarily the
			// earliest date.
			return selectedCells.Count == 0 ? null : selectedCells[0];
		}
		/// <summary>
		/// The note is saved with the first selected day; an empty note takes the notes icon away.
		/// </summary>
		public void UpdateNotesOnFirstSelectedCell( string note )
		{
			Cell cell = GetFirstSelectedCell();
			if( cell == null )
				return;
			cell.Notes = note;
			// Only the exact empty string removes the notes icon here, and the note is saved even
			// then.
			if( note == "" )
				cell.Images.Remove( Data.IconTypes.Notes.ToString() );
			else
				AddIcon( cell , Data.IconTypes.Notes );
			cell.CalendarDayObject.Notes = note;
			dataAccess.SaveWorkCalendarDay( cell.CalendarDayObject );
			cell.Invalidate( true );
		}
		#endregion
	}
}
