namespace ZALDETIA.WinControls
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	using ZALDETIA.WinControls.Data;
	using ZALDETIA.WinControls.Utils;
	using ZALDETIA.WinControls.Component;

	/// <summary>
	/// Summary description for MyMonthCalendar.
	/// </summary>
	public class MyMonthCalendar : System.Windows.Forms.UserControl
	{
		public event MouseEventHandler			DateMouseDown;
		public event IconMouseEventHandler		IconMouseDown;
		public event EventHandler				DateClicked;
		public event EventHandler				DateDoubleClicked;
		public event ShiftMouseEventHandler		DateShiftClicked;
		public event ShiftMouseEventHandler		DateShiftDoubleClicked;
		public event EventHandler				AfterDateSelected;
		public event EventHandler				CellFormatChanged;
		public event CellDragEventHandler		CellDragDrop2;
		public event DragEventHandler			CellDragDrop;

		private DateTime m_oCurrentDate;
		private DateTime dragDate;
		private ICalendarDataAccess m_oDataAccess;
		private Branch m_oCurrentBranch;
		private ImageList m_oIcons;
		private bool isInit = false;

		private Color backColor;
		private Color foreColor;
		private Color gridColor;	// Grid color
		private Font font;
		
		private CellCollection m_oDays;
		private CellCollection m_oSelectedCells;
		private CellFormat m_oCellFormat;
		private Cell m_oLastSelectedCell;

		private int headerHeight = 20;
		private float dayHeaderHeight = 16;

		private int rows = 6;
		private int cols = 7;

		private bool pressShift = false;

		private bool selectMode;
		private Cell startSelectCell;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Back color of calendar grid.
		/// </summary>
		public override Color BackColor
		{
			get
			{
				return backColor;
			}
			set
			{
				if (backColor != value)
				{
					backColor = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Fore color of calendar grid.
		/// </summary>
		public override Color ForeColor
		{
			get
			{
				return foreColor;
			}
			set
			{
				if (foreColor != value)
				{
					foreColor = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Line color between the cell.
		/// </summary>
		public Color GridColor
		{
			get
			{
				return gridColor;
			}
			set
			{
				if (gridColor != value)
				{
					gridColor = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Calendar grid font.
		/// </summary>
		public override Font Font
		{
			get
			{
				return font;
			}
			set
			{
				if (font!=value)
				{
					// The font is copied from the family, size and style of the value passed in,
					// so the control does not share the caller's Font object.
					Font oldFont = font;
					font = new Font(value.FontFamily, value.Size, value.Style);
					if (oldFont != null) oldFont.Dispose();
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		public MyMonthCalendar()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			backColor = Color.Silver;
			foreColor = Color.Black;
			gridColor = Color.White;
			font = new Font("Tahoma", 8.5f);
			
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.ResizeRedraw, true);
			SetStyle(ControlStyles.DoubleBuffer, true);

			m_oCellFormat = new CellFormat();

			InitCellComponent();
		}

		/// <summary>
		/// Initialize user control.
		/// </summary>
		/// <param name="da"></param>
		public void Initialize(ICalendarDataAccess da)
		{
			this.m_oDataAccess = da;
			this.isInit = true;
			this.pressShift = false;
			m_oCurrentDate = DateTime.Today;
			m_oSelectedCells = new CellCollection();
		}

		/// <summary>
		/// Initial a new calendar style.
		/// </summary>
		/// <param name="format"></param>
		public void InitializeCalendarStyle(CellFormat format)
		{
			m_oCellFormat = format;
			Invalidate(true);

			if (m_oDays != null)
			{
				for (int i = 0; i < m_oDays.Count; i++)
				{
					m_oDays[i].CellFormat = m_oCellFormat;
					m_oDays[i].Invalidate(true);
				}
			}
		}

		/// <summary>
		/// Initialize and setup all subcell in calendar.
		/// </summary>
		private void InitializeCells()
		{
			// Loads every cell, locked ones included, from the data access for the current branch.
			// Days with no stored record get a fresh CalendarDay whose type comes from the preset
			// for that weekday, or else Saturday and Sunday fall back to Weekend and all other
			// days to WorkDay.
			int count = m_oDays.Count;
			DateTime date;
			
			for (int i = 0; i < count; i++)
			{
				date = m_oDays[i].CellDate;

				if (m_oCurrentBranch != null)
				{
					// The data access is dereferenced with no null check, so Initialize must have
					// been called before the first paint or refresh.
					CalendarDay day = m_oDataAccess.GetWorkCalendarDay(m_oCurrentBranch.ID, date, true);

					if (day != null)
					{
						m_oDays[i].CellType = day.Type;
						m_oDays[i].Notes = day.Notes;
						m_oDays[i].Text = day.Description;
						m_oDays[i].CalendarDayObject = day;
						m_oDays[i].Shifts = day.Shifts;

						// The Contains checks keep an icon from being added twice when the same
						// cell is loaded more than once.
						if (day.Type == CalendarDayType.Holiday && 
							!m_oDays[i].Images.Contains(IconTypes.Holiday.ToString()))
						{
							// Icons are taken by position: index 0 is the holiday icon, 1 is notes
							// and 2 is shifts. SetIconImages must supply at least three images,
							// and they must follow the IconTypes order because
							// AddIconToSelectedCells indexes by (int)type.
							m_oDays[i].Images.Add(IconTypes.Holiday.ToString(), m_oIcons.Images[0]);
						}

						if (day.Notes != null && day.Notes.Trim() != "" && 
							!m_oDays[i].Images.Contains(IconTypes.Notes.ToString()))
						{
							m_oDays[i].Images.Add(IconTypes.Notes.ToString(), m_oIcons.Images[1]);
						}

						if (day.Shifts != null && day.Shifts.Count > 0 && 
							!m_oDays[i].Images.Contains(IconTypes.HasShift.ToString()))
						{
							m_oDays[i].Images.Add(IconTypes.HasShift.ToString(), m_oIcons.Images[2]);
						}
					}
					else
					{
						CalendarDay presetDay = m_oDataAccess.GetPresetDayOfWeek((int)date.DayOfWeek);
						day = new CalendarDay();
												
						if (presetDay != null)
						{
							day.Type = presetDay.Type;
							m_oDays[i].CellType = presetDay.Type;
						}
						else
						{
							if (date.DayOfWeek == DayOfWeek.Saturday || (int)date.DayOfWeek == 0)
							{
								day.Type = CalendarDayType.Weekend;
								m_oDays[i].CellType = CalendarDayType.Weekend;
							}
							else
							{
								day.Type = CalendarDayType.WorkDay;
								m_oDays[i].CellType = CalendarDayType.WorkDay;
							}
						}
						day.Day = date.Day;
						day.Month = date.Month;
						day.Year = date.Year;
						// Only the branch path sets BranchID. A day built with no branch carries
						// no branch, which matters when it is later saved.
						day.BranchID = m_oCurrentBranch.ID;

						m_oDays[i].Notes = "";
						m_oDays[i].Text = "";
						m_oDays[i].CalendarDayObject = day;
						m_oDays[i].Shifts = day.Shifts;
					}
				}
				else
				{
					CalendarDay presetDay = m_oDataAccess.GetPresetDayOfWeek((int)date.DayOfWeek);
					CalendarDay day = new CalendarDay();
					
					if (presetDay != null)
					{
						day.Type = presetDay.Type;
						m_oDays[i].CellType = presetDay.Type;
					}
					else
					{
						if (date.DayOfWeek == DayOfWeek.Saturday || (int)date.DayOfWeek == 0)
						{
							day.Type = CalendarDayType.Weekend;
							m_oDays[i].CellType = CalendarDayType.Weekend;
						}
						else
						{
							day.Type = CalendarDayType.WorkDay;
							m_oDays[i].CellType = CalendarDayType.WorkDay;
						}
					}
					day.Day = date.Day;
					day.Month = date.Month;
					day.Year = date.Year;
					m_oDays[i].Notes = "";
					m_oDays[i].Text = "";
					m_oDays[i].CalendarDayObject = day;
					m_oDays[i].Shifts = day.Shifts;
				}
			}
		}

		/// <summary>
		/// Refresh all calendar day in this month.
		/// </summary>
		public void RefreshCalendar()
		{
			// DateTime.MinValue means no date was ever set, as it is before Initialize runs, so
			// nothing is laid out in that case.
			if (m_oCurrentDate != DateTime.MinValue)
			{
				SetCellDateTime(m_oCurrentDate.Year, m_oCurrentDate.Month);
				InitializeCells();
				Invalidate(true);
			}
		}

		/// <summary>
		/// Set icon images.
		/// </summary>
		/// <param name="icons"></param>
		public void SetIconImages(ImageList icons)
		{
			this.m_oIcons = icons;
		}

		/// <summary>
		/// Set current calendar branch.
		/// </summary>
		/// <param name="branch"></param>
		public void SetCurrentBranch(Branch branch)
		{
			this.m_oCurrentBranch = branch;
		}

		/// <summary>
		/// Set current date in calendar.
		/// </summary>
		/// <param name="date"></param>
		public void SetCurrentDate(DateTime date)
		{
			m_oCurrentDate = date;
		}

		/// <summary>
		/// Initial all sub cells in calendar grid.
		/// </summary>
		private void InitCellComponent()
		{
			m_oCellFormat.CellFormatChanged +=new EventHandler(OnCellFormatChanged);
			EventHandler afterSelect = new EventHandler(OnCellAfterSelected);
			EventHandler doubleClickEvent = new EventHandler(OnCellDoubleClicked);
			MouseEventHandler mouseDown = new MouseEventHandler(OnCellMouseDown);
			MouseEventHandler mouseUp = new MouseEventHandler(OnCellMouseUp);
			KeyEventHandler keyDown = new KeyEventHandler(OnCellKeyDown);
			KeyEventHandler keyUp = new KeyEventHandler(OnCellKeyUp);
			IconMouseEventHandler iconMouseDown = new IconMouseEventHandler(OnIconMouseDown);
			DragEventHandler dragEnter = new DragEventHandler(OnCellDragEnter);
			DragEventHandler cellDrop = new DragEventHandler(OnCellDragDrop);
			DragEventHandler cellDrop2 = new DragEventHandler(OnCellDragDrop2);
			
			this.m_oDays = new CellCollection();

			int count = cols * rows;
			for (int i = 0; i < count; i++)
			{
				Cell cell = new Cell(m_oCellFormat);
				cell.CellIndex = i;
				cell.AfterSelected +=afterSelect;
				cell.CellDoubleClick +=doubleClickEvent;
				cell.CellShiftDoubleClick +=new ShiftMouseEventHandler(OnCellShiftDoubleClicked);
				cell.CellClick +=new EventHandler(OnCellClicked);
				cell.CellShiftClick +=new ShiftMouseEventHandler(OnCellShiftClicked);
				cell.CellMouseDown +=mouseDown;
				cell.CellMouseUp +=mouseUp;
				cell.KeyDown +=keyDown;
				cell.KeyUp +=keyUp;
				cell.IconMouseDown += iconMouseDown;
				cell.DragEnter += dragEnter;
				cell.CellDragDrop += cellDrop;
				cell.CellDragDrop2 +=cellDrop2;
				cell.CellPropertiesChanged +=new EventHandler(OnCellPropertiesChanged);

				this.m_oDays.Add(cell);
				this.Controls.Add(cell);
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
				if(components != null)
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
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		#region Event Handler
		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rect = new Rectangle(0, 0, 
				ClientRectangle.Width-1, ClientRectangle.Height-1);

			DrawControl(e.Graphics, rect);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			// Bounds depend on the client size, so a resize flags a full re-layout for the next
			// paint.
			isInit = true;
			Refresh();
		}

		private void DrawControl(Graphics g, Rectangle rect)
		{			
			Pen gridPen = new Pen(gridColor);
			Rectangle headerRect = new Rectangle(rect.X, rect.Y, rect.Width, headerHeight);
			
			DrawHeader(g, headerRect);
			
			Rectangle dayHeaderRect = new Rectangle(rect.X, rect.Y + headerHeight + 1, 
				rect.Width-2, rect.Height-headerHeight-1);
			DrawDaysHeader(g, dayHeaderRect, dayHeaderHeight);

			// The body starts below the day-name row plus a 4 pixel gap, which leaves room for the
			// 3 pixel line drawn under the day names.
			Rectangle bodyRect = new Rectangle(dayHeaderRect.X + 1, dayHeaderRect.Y + (int)dayHeaderHeight + 4,
				dayHeaderRect.Width, dayHeaderRect.Height - (int)dayHeaderHeight - 4);
			// Cell layout and data loading run only on the first paint after Initialize or a
			// resize, not on every paint. isInit is cleared afterwards so that Invalidate does not
			// loop back into another reload.
			if (isInit)
			{
				SetCellLocation(bodyRect);
				RefreshCalendar();
				isInit = false;
				Invalidate(dayHeaderRect);
			}

			gridPen.Dispose();
		}

		/// <summary>
		/// Draw header on monthly calendar.
		/// </summary>
		/// <param name="g"></param>
		/// <param name="rect"></param>
		private void DrawHeader(Graphics g, Rectangle rect)
		{
			Brush headerBackBrush = new SolidBrush(m_oCellFormat.TitleBackColor);
			Pen gridPen = new Pen(gridColor);
			Brush foreBrush = new SolidBrush(m_oCellFormat.TitleForeColor);

			g.FillRectangle(headerBackBrush, rect);
			g.DrawRectangle(gridPen, rect);

			StringFormat format = new StringFormat();
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;
			g.DrawString(m_oCurrentDate.ToString("MMMM, yyyy"), m_oCellFormat.TitleFont, 
				foreBrush, rect, format);

			format.Dispose();
			foreBrush.Dispose();
			headerBackBrush.Dispose();
			gridPen.Dispose();
		}

		/// <summary>
		/// Draw day of week header of monthly calendar.
		/// </summary>
		/// <param name="g"></param>
		/// <param name="bodyRect"></param>
		/// <param name="dayHeaderHeight"></param>
		private void DrawDaysHeader(Graphics g, Rectangle bodyRect, float dayHeaderHeight)
		{
			// The column width is a float so that seven columns fill the width exactly. The extra
			// +i in x leaves a 1 pixel gap for each grid line.
			float width = bodyRect.Width / 7.0f;

			StringFormat format = new StringFormat();
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;
			Brush foreBrush = new SolidBrush(foreColor);
			Brush backgroundBrush = new SolidBrush(backColor);
			Pen gridPen = new Pen(gridColor);
			
			for (int i = 0; i < 7; i++)
			{
				RectangleF rect = new RectangleF(bodyRect.X + width * i + i - 1, bodyRect.Y, 
					width, dayHeaderHeight);
				g.FillRectangle(backgroundBrush, rect);
				// Enum.GetName on values 0-6 gives the day names Sunday to Saturday, matching the
				// Sunday-first order used by SetCellDateTime.
				string day = Enum.GetName(typeof(DayOfWeek), i);
				g.DrawString(day, font, foreBrush, rect, format);
				g.DrawLine(gridPen, rect.Right, rect.Y, rect.Right, rect.Y + dayHeaderHeight);
			}
			gridPen.Width = 3;
			g.DrawLine(gridPen, bodyRect.Left, bodyRect.Bottom, bodyRect.Right, bodyRect.Bottom);

			gridPen.Dispose();
			format.Dispose();
			foreBrush.Dispose();
			backgroundBrush.Dispose();
		}

		/// <summary>
		/// Set all sub cells location.
		/// </summary>
		/// <param name="rect"></param>
		private void SetCellLocation(Rectangle rect)
		{
			// Integer division can leave a few pixels unused at the right and bottom. The +i and
			// +j offsets make room for 1 pixel grid lines between cells.
			int cellWidth = rect.Width / cols;
			int cellHeight = rect.Height / rows;

			int count = cols * rows;
			int j = 0;
			int i = 0;
			for (int index = 0; index < count; index++)
			{
				Rectangle cellRect = new Rectangle(rect.X + i * cellWidth + i - 1, 
					rect.Y + j * cellHeight + j - 1, cellWidth, cellHeight);
				m_oDays[index].Bounds = cellRect;

				i++;
				if (i == cols)
				{
					j++;
					i = 0;
				}
			}
		}

		private void SetCellDateTime()
		{
			SetCellDateTime(DateTime.Today.Month);
		}

		private void SetCellDateTime(int month)
		{
			SetCellDateTime(DateTime.Today.Year, month);
		}

		/// <summary>
		/// Initial date and time for all sub cells.
		/// </summary>
		/// <param name="year"></param>
		/// <param name="month"></param>
		private void SetCellDateTime(int year, int month)
		{
			// Lays the month onto a fixed 6x7 grid starting on Sunday. Example: if the 1st is a
			// Wednesday (3), cells 0-2 hold the last three days of the previous month, cell 3 is
			// the 1st, and the cells after the last day are filled too.
			DateTime start = new DateTime(year, month, 1);
			int days = DateTime.DaysInMonth(year, month);
			DateTime end = new DateTime(year, month, days);
			// GetHashCode on a DayOfWeek returns its underlying value, 0 for Sunday to 6 for
			// Saturday, which is the column of the 1st.
			int whichdayofweek = start.DayOfWeek.GetHashCode();
			
			TimeSpan tspan = end.Subtract(start);
			// dayDiff is the day count minus one, e.g. 30 for a 31-day month, so startday >
			// dayDiff marks the first cell after the last day.
			int dayDiff = tspan.Days;

			int count = cols * rows;
			
			int startday = 0;
			for (int index = 0; index < count; index++)
			{
				// Images and text are cleared on every cell here, so InitializeCells must run
				// after this to add the holiday, notes and shift icons again.
				m_oDays[index].Images.Clear();
				m_oDays[index].Text = "";
				
				// Cells outside the month are locked and get a date counted back from the 1st. For
				// trailing cells whichdayofweek - index is negative, so Subtract moves forward in
				// time; cell 35 with the 1st on a Wednesday gets the 1st plus 32 days.
				if (index < whichdayofweek || startday > dayDiff)
				{
					m_oDays[index].CellDate = start.Subtract(new TimeSpan(whichdayofweek - index, 0, 0, 0));
					m_oDays[index].Locked = true;
				}
				else
				{
					m_oDays[index].CellDate = start.AddDays(startday);
					m_oDays[index].Locked = false;
					startday++;
				}
			}
		}

		/// <summary>
		/// Clear selected on all selected cells.
		/// </summary>
		private void UnSelectedAllCells()
		{
			this.SuspendLayout();
			for (int i = 0; i < m_oSelectedCells.Count; i++)
			{
				m_oSelectedCells[i].Selected = false;
				m_oSelectedCells[i].Invalidate();
			}
			m_oSelectedCells.Clear();
			this.ResumeLayout(true);
		}

		/// <summary>
		/// Selected all cells between from and to.
		/// </summary>
		/// <param name="from"></param>
		/// <param name="to"></param>
		private void SelectCell(Cell from, Cell to)
		{
			// This walks cell indices upward, so from must not come after to. The caller orders
			// the two cells by date, which matches index order on this grid.
			int start = from.CellIndex;
			int end = to.CellIndex;
			
			for (int i = start; i <= end; i++)
			{
				m_oDays[i].Selected = true;
				m_oDays[i].Invalidate();
			}
			OnAfterSelected();
		}

		/// <summary>
		/// Remove specific icon on all selected cells.
		/// </summary>
		/// <param name="type"></param>
		public void RemoveIconFromSelectedCells(IconTypes type)
		{
			if (m_oSelectedCells != null)
			{
				for (int i = 0; i < m_oSelectedCells.Count; i++)
				{
					m_oSelectedCells[i].Images.Remove(type.ToString());
					m_oSelectedCells[i].Invalidate(true);
				}
			}
		}

		/// <summary>
		/// Add specific icon on all selected cells.
		/// </summary>
		/// <param name="type"></param>
		public void AddIconToSelectedCells(IconTypes type)
		{
			if (m_oSelectedCells != null)
			{
				for (int i = 0; i < m_oSelectedCells.Count; i++)
				{
					if (!m_oSelectedCells[i].Images.ContainsKey(type.ToString()))
					{
						m_oSelectedCells[i].Images.Add(type.ToString(), m_oIcons.Images[(int)type]);
						m_oSelectedCells[i].Invalidate(true);
					}
				}
			}
		}

		/// <summary>
		/// Update all selected cells in calendar to specific CalendarDayType.
		/// </summary>
		/// <param name="type"></param>
		public void UpdateCalendarDayTypeOnSelectedCells(CalendarDayType type)
		{
			if (m_oSelectedCells != null)
			{
				for (int i = 0; i < m_oSelectedCells.Count; i++)
				{
					CalendarDay day = m_oSelectedCells[i].CalendarDayObject;
					day.Type = type;
					// Each selected day is saved one at a time, so if a save fails partway, the
					// earlier days stay saved.
					this.m_oDataAccess.SaveWorkCalendarDay(day);

					// The holiday icon is removed before the type changes and added again after
					// it. Both helpers act on every selected cell, not only on cell i.
					if (m_oSelectedCells[i].CellType == CalendarDayType.Holiday)
					{
						RemoveIconFromSelectedCells(IconTypes.Holiday);
					}

					m_oSelectedCells[i].CellType = type;

					if (m_oSelectedCells[i].CellType == CalendarDayType.Holiday)
					{
						AddIconToSelectedCells(IconTypes.Holiday);
					}

					m_oSelectedCells[i].Invalidate(true);
				}
			}
		}

		/// <summary>
		/// Get the first selected cell.
		/// </summary>
		/// <returns></returns>
		public Cell GetFirstSelectedCell()
		{
			if (m_oSelectedCells == null || m_oSelectedCells.Count == 0)
				return null;
			else
				return m_oSelectedCells[0];
		}

		/// <summary>
		/// Update note on first selected cell.
		/// </summary>
		/// <param name="note"></param>
		public void UpdateNotesOnFirstSelectedCell(string note)
		{
			if (m_oSelectedCells != null && m_oSelectedCells.Count > 0)
			{
				m_oSelectedCells[0].Notes = note;
				// Only an exactly empty string removes the notes icon, so whitespace-only notes
				// keep it.
				if (note == "")
				{
					m_oSelectedCells[0].Images.Remove(IconTypes.Notes.ToString());
				}
				else if (!m_oSelectedCells[0].Images.ContainsKey(IconTypes.Notes.ToString()))
				{
					m_oSelectedCells[0].Images.Add(IconTypes.Notes.ToString(), m_oIcons.Images[(int)IconTypes.Notes]);
				}

				m_oSelectedCells[0].CalendarDayObject.Notes = note;
				this.m_oDataAccess.SaveWorkCalendarDay(m_oSelectedCells[0].CalendarDayObject);

				m_oSelectedCells[0].Invalidate(true);
			}
		}

		/// <summary>
		/// Cell after selected event hander.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellAfterSelected(Object sender, EventArgs e)
		{
			Cell cell = (Cell)sender;
			// In selectMode, cells pile up in the selection without raising AfterDateSelected.
			// SelectCell raises that event itself once the whole range is selected.
			if (selectMode)
			{
				if (!this.m_oSelectedCells.Contains(cell))
					m_oSelectedCells.Add(cell);
			}
			else
			{
				UnSelectedAllCells();
				m_oSelectedCells.Add(cell);
				OnAfterSelected();
			}
		}

		/// <summary>
		/// Cell clicked event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellClicked(object sender, EventArgs e)
		{
			if (m_oLastSelectedCell == null)
			{
				m_oLastSelectedCell = (Cell)sender;
			}
			else
			{
				if (!m_oLastSelectedCell.Equals(sender))
				{
					// SelectedShift -1 clears the shift highlight on the previously clicked cell
					// when another cell is clicked.
					m_oLastSelectedCell.SelectedShift = -1;
					m_oLastSelectedCell.Invalidate(true);
					m_oLastSelectedCell.Refresh();
					m_oLastSelectedCell = (Cell)sender;
				}
			}
			if (DateClicked != null)
				DateClicked(sender, e);
		}

		/// <summary>
		/// Cell is shift clicked on event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="shift"></param>
		/// <param name="e"></param>
		protected void OnCellShiftClicked(Cell sender, Shift shift, EventArgs e)
		{
			if (DateShiftClicked != null)
				DateShiftClicked(sender, shift, e);
		}

		/// <summary>
		/// Cell double clicked event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellDoubleClicked(Object sender, EventArgs e)
		{
			if (DateDoubleClicked != null)
				DateDoubleClicked(sender, e);
		}

		/// <summary>
		/// Cell is shift double clicked event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="shift"></param>
		/// <param name="e"></param>
		protected void OnCellShiftDoubleClicked(Cell sender, Shift shift, EventArgs e)
		{
			if (DateShiftDoubleClicked != null)
				DateShiftDoubleClicked(sender, shift, e);
		}

		/// <summary>
		/// Cell mouse down event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellMouseDown(Object sender, MouseEventArgs e)
		{
			Cell cell = (Cell)sender;

			// With Shift held, the range is always taken from the anchor cell startSelectCell, and
			// the selection is rebuilt from scratch on every click.
			if (pressShift)
			{
				selectMode = true;
				if (startSelectCell == null) startSelectCell = cell;
				UnSelectedAllCells();

				if (cell.CellDate.CompareTo(startSelectCell.CellDate) > 0)
				{
					SelectCell(startSelectCell, cell);
				}
				else
				{
					SelectCell(cell, startSelectCell);
				}
			}
			else
			{
				startSelectCell = cell;
				
				// selectMode is turned off only while Selected is set. This makes
				// OnCellAfterSelected, which presumably runs when Selected is set, replace the
				// selection rather than add to it, and then it is turned back on so that a drag
				// can extend the selection.
				selectMode = false;
				cell.Selected = true;
				cell.Invalidate();
				selectMode = true;
			}

			if (DateMouseDown != null)
				DateMouseDown(cell, e);
		}

		/// <summary>
		/// Cell mouse up event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellMouseUp(Object sender, MouseEventArgs e)
		{}

		/// <summary>
		/// Cell key down event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellKeyDown(Object sender, KeyEventArgs e)
		{
			// Shift state is tracked only through key events raised on the cells, so a cell has to
			// have focus for a Shift-click to select a range.
			this.pressShift = e.Shift;
		}

		/// <summary>
		/// Cell key up event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellKeyUp(Object sender, KeyEventArgs e)
		{
			this.pressShift = false;
		}

		/// <summary>
		/// Cell format changed event handler.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void OnCellFormatChanged(Object sender, EventArgs e)
		{
			Invalidate(true);

			if (CellFormatChanged != null)
				CellFormatChanged(sender, e);
		}

		/// <summary>
		/// On icon mouse down event handler.
		/// </summary>
		/// <param name="cell"></param>
		/// <param name="iconKey"></param>
		/// <param name="e"></param>
		protected void OnIconMouseDown(Cell cell, String iconKey, System.Windows.Forms.MouseEventArgs e)
		{
			if (IconMouseDown != null)
				IconMouseDown(cell, iconKey, e);
		}

		protected void OnCellDragEnter(object data, System.Windows.Forms.DragEventArgs e)
		{
			AllowDrop = true;
			e.Effect = DragDropEffects.All;
		}

		protected void OnCellDragDrop(object data, System.Windows.Forms.DragEventArgs e)
		{
			if (CellDragDrop != null)
				CellDragDrop(data, e);
		}

		/// <summary>
		/// On cell is dragged and droped.
		/// </summary>
		/// <param name="data"></param>
		/// <param name="e"></param>
		protected void OnCellDragDrop2(object data, System.Windows.Forms.DragEventArgs e)
		{
			// The payload of the second drop event is expected to convert to a DateTime. The
			// target date is dragDate, taken from the cell under the drop point.
			DateTime sourceDate = Convert.ToDateTime(data);
			Point dropPoint = PointToClient(new Point(e.X, e.Y));
			for (int i = 0; i < m_oDays.Count; i++)
			{
				if (m_oDays[i].Bounds.Contains(dropPoint))
					dragDate = m_oDays[i].CellDate;
			}

			if (CellDragDrop2 != null)
			{
				CellDragEventArgs args = new CellDragEventArgs(dragDate, sourceDate);
				CellDragDrop2(null, args, e);
			}
		}

		/// <summary>
		/// Cell propeties changed event handler.
		/// </summary>
		/// <param name="data"></param>
		/// <param name="e"></param>
		protected void OnCellPropertiesChanged(object data, EventArgs e)
		{
			Cell cell = (Cell)data;
		}

		/// <summary>
		/// Date selected event handler.
		/// </summary>
		protected void OnAfterSelected()
		{
			if (AfterDateSelected != null)
			{
				// The event is passed the selected CalendarDay objects as its sender, in selection
				// order, not this control.
				CalendarDayCollection days = new CalendarDayCollection();
				for (int i = 0; i < m_oSelectedCells.Count; i++)
				{
					days.Add(m_oSelectedCells[i].CalendarDayObject);
				}
				AfterDateSelected(days, EventArgs.Empty);
			}
		}
		#endregion
	}
}
