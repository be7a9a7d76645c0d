/*
 * Wraps a MyMonthCalendar grid with a month bar (previous/next buttons and a month-year up-down
 * picker) and a right-click menu for day type, shift, notes and properties. Initialize must run
 * first: it passes the data access to the inner calendar, builds the shared CellFormat, subscribes
 * to the inner calendar's events and moves to today. Most inner events are re-raised through this
 * control's own public events. Some handlers also open dialogs and save through the data access.
 * SetCurrentDate keeps m_oCurrentDate, the picker and the inner calendar on the same date.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using ZALDETIA.WinControls.Data;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Utils;

namespace ZALDETIA.WinControls
{
	public class MonthCalendarControl : System.Windows.Forms.UserControl
	{
		#region Local Variables

		ICalendarDataAccess m_oDataAccess;
		/// <summary>
		/// Built by InitializeCellFormat and passed to the inner calendar; ChangeCellColor edits
		/// this instance and passes it again so the new colours take effect.
		/// </summary>
		CellFormat			m_oCellFormat;

		/// <summary>
		/// Set only by InitializeDate and SetCurrentDate; the previous/next buttons step a month
		/// from this value.
		/// </summary>
		DateTime			m_oCurrentDate;	// LAST DATE SELECTED
		/// <summary>
		/// May be null; SetCurrentBranch forwards null but skips the refresh.
		/// </summary>
		Branch				m_oCurrentBranch;
		ImageList			m_oIcons;

		#endregion

		#region Events

		// Mouse-down event for all cells
		public event MouseEventHandler DateMouseDown;

		// Mouse-down event for "note" and "others" icons
		public event IconMouseEventHandler IconMouseDown;
		
		// Left-click event for all cells
		public event EventHandler DateClicked;
		
		// Shift-click event for all cells
		public event ShiftMouseEventHandler DateShiftClicked;
		
		// Double-click event for all cells
		public event EventHandler DateDoubleClicked;
		
		// Control-shift-click event for all cells
		public event ShiftMouseEventHandler DateShiftDoubleClicked;

		// Drag-drop event
		[Category("DragDrop")]
		public event CellDragEventHandler MonthViewDragDrop;
		
		/// <summary>
		/// Re-raised from the inner CellDragDrop, while MonthViewDragDrop is re-raised from
		/// CellDragDrop2 with cell drag arguments.
		/// </summary>
		public event DragEventHandler MonthCalendarDragDrop;

		#endregion

		#region Components

		/// <summary>
		/// Fills panel_lower and uses calendarMenus as its context menu.
		/// </summary>
		private MyMonthCalendar myMonthCalendar1;

		#endregion

		private System.Windows.Forms.Panel panel_upper;
		private System.Windows.Forms.Panel panel_btnLeft;
		private System.Windows.Forms.Panel panel_btnRight;
		private System.Windows.Forms.Button btnNextMonth;
		private System.Windows.Forms.Panel panel_lower;
		private System.Windows.Forms.Button btnPrevMonth;
		private System.Windows.Forms.MenuItem menuSetAsWorkDate;
		private System.Windows.Forms.DateTimePicker datePicker;
		private System.Windows.Forms.ContextMenu calendarMenus;
		private System.Windows.Forms.MenuItem menuSetAsWeekday;
		private System.Windows.Forms.MenuItem menuSetAsWeekend;
		private System.Windows.Forms.MenuItem menuSetAsHoliday;
		private System.Windows.Forms.MenuItem menuSetAsFloatingHoliday;
		/// <summary>
		/// menuItem1 and menuItem2 are separators; each item's Index matches its position in
		/// calendarMenus, so reordering needs both changed.
		/// </summary>
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuNotes;
		private System.Windows.Forms.MenuItem menuProperties;
		private System.Windows.Forms.Panel panel_datepicker;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem miEditShift;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Constructor
		/// <summary>
		/// Only builds the child controls; the calendar has no data, format or forwarded events
		/// until Initialize is called.
		/// </summary>
		public MonthCalendarControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		#endregion 

		#region Dispose
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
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
		#endregion 

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.myMonthCalendar1 = new ZALDETIA.WinControls.MyMonthCalendar();
			this.calendarMenus = new System.Windows.Forms.ContextMenu();
			this.menuSetAsWeekday = new System.Windows.Forms.MenuItem();
			this.menuSetAsWeekend = new System.Windows.Forms.MenuItem();
			this.menuSetAsHoliday = new System.Windows.Forms.MenuItem();
			this.menuSetAsFloatingHoliday = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuNotes = new System.Windows.Forms.MenuItem();
			this.menuProperties = new System.Windows.Forms.MenuItem();
			this.panel_upper = new System.Windows.Forms.Panel();
			this.panel_btnLeft = new System.Windows.Forms.Panel();
			this.btnPrevMonth = new System.Windows.Forms.Button();
			this.panel_btnRight = new System.Windows.Forms.Panel();
			this.btnNextMonth = new System.Windows.Forms.Button();
			this.panel_datepicker = new System.Windows.Forms.Panel();
			this.datePicker = new System.Windows.Forms.DateTimePicker();
			this.panel_lower = new System.Windows.Forms.Panel();
			this.menuSetAsWorkDate = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.miEditShift = new System.Windows.Forms.MenuItem();
			this.panel_upper.SuspendLayout();
			this.panel_btnLeft.SuspendLayout();
			this.panel_btnRight.SuspendLayout();
			this.panel_datepicker.SuspendLayout();
			this.panel_lower.SuspendLayout();
			this.SuspendLayout();
			// 
			// myMonthCalendar1
			// 
			this.myMonthCalendar1.ContextMenu = this.calendarMenus;
			this.myMonthCalendar1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.myMonthCalendar1.GridColor = System.Drawing.Color.White;
			this.myMonthCalendar1.Name = "myMonthCalendar1";
			this.myMonthCalendar1.Size = new System.Drawing.Size(696, 544);
			this.myMonthCalendar1.TabIndex = 1;
			this.calendarMenus.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						   this.menuSetAsWeekday,
																						   this.menuSetAsWeekend,
																						   this.menuSetAsHoliday,
																						   this.menuSetAsFloatingHoliday,
																						   this.menuItem1,
																						   this.miEditShift,
																						   this.menuItem2,
																						   this.menuNotes,
																						   this.menuProperties});
			// 
			// menuSetAsWeekday
			// 
			this.menuSetAsWeekday.Index = 0;
			this.menuSetAsWeekday.Text = "Set as Weekday";
			this.menuSetAsWeekday.Click += new System.EventHandler(this.menuSetAsWorkday_Click);
			// 
			// menuSetAsWeekend
			// 
			this.menuSetAsWeekend.Index = 1;
			this.menuSetAsWeekend.Text = "Set as Weekend";
			this.menuSetAsWeekend.Click += new System.EventHandler(this.menuSetAsWeekend_Click);
			// 
			// menuSetAsHoliday
			// 
			this.menuSetAsHoliday.Index = 2;
			this.menuSetAsHoliday.Text = "Set as Holiday";
			this.menuSetAsHoliday.Click += new System.EventHandler(this.menuSetAsHoliday_Click);
			// 
			// menuSetAsFloatingHoliday
			// 
			this.menuSetAsFloatingHoliday.Index = 3;
			this.menuSetAsFloatingHoliday.Text = "Set as Floating Holiday";
			this.menuSetAsFloatingHoliday.Click += new System.EventHandler(this.menuSetAsFloatingHoliday_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 4;
			this.menuItem1.Text = "-";
			// 
			// menuNotes
			// 
			this.menuNotes.Index = 7;
			this.menuNotes.Text = "Notes...";
			this.menuNotes.Click += new System.EventHandler(this.menuNotes_Click);
			// 
			// menuProperties
			// 
			this.menuProperties.Index = 8;
			this.menuProperties.Text = "Properties...";
			this.menuProperties.Click += new System.EventHandler(this.menuProperties_Click);
			// 
			// panel_upper
			// 
			this.panel_upper.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.panel_btnLeft,
																					  this.panel_btnRight,
																					  this.panel_datepicker});
			this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel_upper.Name = "panel_upper";
			this.panel_upper.Size = new System.Drawing.Size(696, 24);
			this.panel_upper.TabIndex = 2;
			// 
			// panel_btnLeft
			// 
			this.panel_btnLeft.Controls.AddRange(new System.Windows.Forms.Control[] {
																						this.btnPrevMonth});
			this.panel_btnLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel_btnLeft.Name = "panel_btnLeft";
			this.panel_btnLeft.Size = new System.Drawing.Size(24, 24);
			this.panel_btnLeft.TabIndex = 5;
			// 
			// btnPrevMonth
			// 
			this.btnPrevMonth.Dock = System.Windows.Forms.DockStyle.Fill;
			this.btnPrevMonth.Name = "btnPrevMonth";
			this.btnPrevMonth.Size = new System.Drawing.Size(24, 24);
			this.btnPrevMonth.TabIndex = 4;
			this.btnPrevMonth.Text = "<";
			this.btnPrevMonth.Click += new System.EventHandler(this.btnPrevMonth_Click);
			// 
			// panel_btnRight
			// 
			this.panel_btnRight.Controls.AddRange(new System.Windows.Forms.Control[] {
																						 this.btnNextMonth});
			this.panel_btnRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.panel_btnRight.Location = new System.Drawing.Point(672, 0);
			this.panel_btnRight.Name = "panel_btnRight";
			this.panel_btnRight.Size = new System.Drawing.Size(24, 24);
			this.panel_btnRight.TabIndex = 6;
			// 
			// btnNextMonth
			// 
			this.btnNextMonth.Dock = System.Windows.Forms.DockStyle.Fill;
			this.btnNextMonth.Name = "btnNextMonth";
			this.btnNextMonth.Size = new System.Drawing.Size(24, 24);
			this.btnNextMonth.TabIndex = 4;
			this.btnNextMonth.Text = ">";
			this.btnNextMonth.Click += new System.EventHandler(this.btnNextMonth_Click);
			// 
			// panel_datepicker
			// 
			this.panel_datepicker.Controls.AddRange(new System.Windows.Forms.Control[] {
																						   this.datePicker});
			this.panel_datepicker.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel_datepicker.DockPadding.Left = 50;
			this.panel_datepicker.DockPadding.Right = 50;
			this.panel_datepicker.Name = "panel_datepicker";
			this.panel_datepicker.Size = new System.Drawing.Size(696, 24);
			this.panel_datepicker.TabIndex = 5;
			// 
			// datePicker
			// 
			this.datePicker.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)));
			this.datePicker.CustomFormat = "MMMM, yyyy";
			this.datePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
			this.datePicker.Location = new System.Drawing.Point(184, 0);
			this.datePicker.Name = "datePicker";
			this.datePicker.ShowUpDown = true;
			this.datePicker.Size = new System.Drawing.Size(320, 20);
			this.datePicker.TabIndex = 4;
			this.datePicker.ValueChanged += new System.EventHandler(this.datePicker_ValueChanged);
			// 
			// panel_lower
			// 
			this.panel_lower.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.myMonthCalendar1});
			this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel_lower.Location = new System.Drawing.Point(0, 24);
			this.panel_lower.Name = "panel_lower";
			this.panel_lower.Size = new System.Drawing.Size(696, 544);
			this.panel_lower.TabIndex = 3;
			// 
			// menuSetAsWorkDate
			// 
			this.menuSetAsWorkDate.Index = -1;
			this.menuSetAsWorkDate.Text = "Set as WorkDate";
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 6;
			this.menuItem2.Text = "-";
			// 
			// miEditShift
			// 
			this.miEditShift.Index = 5;
			this.miEditShift.Text = "Edit Shift...";
			this.miEditShift.Click += new System.EventHandler(this.miEditShift_Click);
			// 
			// MonthCalendarControl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel_lower,
																		  this.panel_upper});
			this.Name = "MonthCalendarControl";
			this.Size = new System.Drawing.Size(696, 568);
			this.panel_upper.ResumeLayout(false);
			this.panel_btnLeft.ResumeLayout(false);
			this.panel_btnRight.ResumeLayout(false);
			this.panel_datepicker.ResumeLayout(false);
			this.panel_lower.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Calendar Basic Methods

		/// Initialize Month Calendar and DataAccess
		public void Initialize(ICalendarDataAccess da)
		{
			// Order matters: the inner calendar gets the data access before its style is applied,
			// and the format must exist before InitializeCalendarStyle reads it. Each call
			// subscribes the handlers again, so a second call makes each re-raised event fire
			// twice.
			m_oDataAccess = da;
			myMonthCalendar1.Initialize(m_oDataAccess);
			InitializeCellFormat();
			myMonthCalendar1.InitializeCalendarStyle(m_oCellFormat);
			InitializeCustomEvents();
			InitializeDate(System.DateTime.Today);
		}

		/// <summary>
		/// Creates a new CellFormat with fixed colours and Tahoma fonts, replacing any earlier
		/// instance.
		/// </summary>
		private void InitializeCellFormat() 
		{
			m_oCellFormat = new ZALDETIA.WinControls.Component.CellFormat();
			m_oCellFormat.BorderColor = Color.Blue;
			m_oCellFormat.FloatingHolidayBackColor = Color.LightBlue;
			m_oCellFormat.FloatingHolidayForeColor = Color.Black;
			m_oCellFormat.Font = new Font("Tahoma",8.5f); 
			m_oCellFormat.HolidayBackColor = Color.Thistle;
			m_oCellFormat.HolidayForeColor = Color.Black;
			m_oCellFormat.NoActiveBackColor = Color.LightGray;
			m_oCellFormat.NoActiveForeColor = Color.WhiteSmoke;
			m_oCellFormat.SelectionBackColor = Color.Empty;
			m_oCellFormat.SelectionForeColor = Color.Red;
			m_oCellFormat.SelectionBorderColor = Color.Red;
			m_oCellFormat.ShiftColor = Color.DeepSkyBlue;
			m_oCellFormat.SelectionShiftBorderColor = Color.Yellow;
			m_oCellFormat.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter;
			m_oCellFormat.TitleBackColor = Color.Gray;
			m_oCellFormat.TitleFont = new Font("Tahoma",8.5f, FontStyle.Bold); 
			m_oCellFormat.TitleForeColor = Color.WhiteSmoke;
			m_oCellFormat.WeekendBackColor = Color.LightSlateGray;
			m_oCellFormat.WeekendForeColor = Color.MintCream;
			m_oCellFormat.WorkDayBackColor = Color.WhiteSmoke;
			m_oCellFormat.WorkDayForeColor = Color.Black;

		}		

		/// <summary>
		/// CellFormatChanged is subscribed, but its handler takes no action.
		/// </summary>
		private void InitializeCustomEvents()
		{
			myMonthCalendar1.DateMouseDown += new MouseEventHandler(myMonthCalendar1_DateMouseDown);
			myMonthCalendar1.IconMouseDown +=new IconMouseEventHandler(OnIconMouseDown);
			myMonthCalendar1.DateClicked +=new EventHandler(OnDateClicked);
			myMonthCalendar1.DateShiftClicked +=new ShiftMouseEventHandler(onDateShiftClicked);
			myMonthCalendar1.DateDoubleClicked +=new EventHandler(OnDateDoubleClicked);
			myMonthCalendar1.DateShiftDoubleClicked +=new ShiftMouseEventHandler(onDateShiftDoubleClicked);
			myMonthCalendar1.CellFormatChanged +=new EventHandler(OnCellFormatChanged);
			myMonthCalendar1.CellDragDrop2 +=new CellDragEventHandler(myMonthCalendar_CellDragDrop2);
			myMonthCalendar1.CellDragDrop +=new DragEventHandler(myMonthCalendar_CellDragDrop);
		}

		public void InitializeDate(DateTime date)
		{
			// Setting the picker after the field fires ValueChanged only if the picker held a
			// different value; that path runs SetCurrentDate and refreshes. If the value is
			// unchanged, nothing refreshes here.
			m_oCurrentDate = date;		
			datePicker.Value = date; 
			myMonthCalendar1.SetCurrentDate(date);
			
		}

		public void SetCurrentBranch(Branch branch)	
		{
			m_oCurrentBranch = branch;
			myMonthCalendar1.SetCurrentBranch(m_oCurrentBranch);
			if (m_oCurrentBranch != null) 
			{
				RefreshCalendar();
			}
		}

		public void SetIconImages(ImageList icons)
		{
			m_oIcons = icons;
			myMonthCalendar1.SetIconImages(m_oIcons);
		}

		public void RefreshCalendar()	
		{
			myMonthCalendar1.RefreshCalendar();
		}

		/// <summary>
		/// When the date differs from the picker, setting Value raises ValueChanged, which
		/// re-enters this method with the same date. The remaining lines then run a second time
		/// with that date. Reading the value back keeps the field equal to what the picker holds.
		/// </summary>
		public void SetCurrentDate(DateTime date)	
		{
			datePicker.Value = date; 
			m_oCurrentDate = datePicker.Value;
			myMonthCalendar1.SetCurrentDate(m_oCurrentDate);
			RefreshCalendar();
		}

		/// <summary>
		/// Returns the shared instance itself, so changes made by the caller reach the same object
		/// that the inner calendar was styled with.
		/// </summary>
		public CellFormat GetCellFormat()
		{
			return m_oCellFormat;
		}

		/// <summary>
		/// Colours are stored per day type, so recolouring one holiday cell recolours every holiday
		/// cell. A cell type outside these four cases changes nothing, but the style is still
		/// applied again.
		/// </summary>
		private void ChangeCellColor(Cell cell,Color backColor, Color foreColor)
		{
			switch (cell.CellType) 
			{
				case CalendarDayType.WorkDay:
					m_oCellFormat.WorkDayBackColor = backColor;
					m_oCellFormat.WorkDayForeColor = foreColor;
					break;
				case CalendarDayType.Weekend:
					m_oCellFormat.WeekendBackColor = backColor;
					m_oCellFormat.WeekendForeColor = foreColor;
					break;
				case CalendarDayType.Holiday:
					m_oCellFormat.HolidayBackColor = backColor;
					m_oCellFormat.HolidayForeColor = foreColor;
					break;
				case CalendarDayType.FloatingHoliday:
					m_oCellFormat.FloatingHolidayBackColor = backColor;
					m_oCellFormat.FloatingHolidayForeColor = foreColor;
					break;
			}
			
			myMonthCalendar1.InitializeCalendarStyle(m_oCellFormat);
		}

#endregion 

		#region User Events

		private void btnPrevMonth_Click(object sender, System.EventArgs e)
		{
			// AddMonths clamps the day: stepping from the 31st into a 30-day month lands on the
			// 30th. The day then stays at 30 in later months.
			SetCurrentDate(m_oCurrentDate.AddMonths(-1));
		}

		private void btnNextMonth_Click(object sender, System.EventArgs e)
		{
			SetCurrentDate(m_oCurrentDate.AddMonths(1));
		}

		private void datePicker_ValueChanged(object sender, System.EventArgs e)
		{
			SetCurrentDate(datePicker.Value);
		}

		/// <summary>
		/// On a right click, the menu opens at the cell's bottom-right corner in inner-calendar
		/// coordinates. DateMouseDown is raised afterwards for every button.
		/// </summary>
		private void myMonthCalendar1_DateMouseDown(object sender, MouseEventArgs e)	
		{
			if(e.Button == MouseButtons.Right)
			{
				Cell currentCell = (Cell)sender;
				if(currentCell != null) 
				{
					calendarMenus.Show(myMonthCalendar1, new Point(currentCell.Right, currentCell.Bottom));
				}
			}
 

			if(DateMouseDown!= null) DateMouseDown(sender, e);
		}

		private void OnIconMouseDown(Cell sender, string iconKey, MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Left) 
			{
				// Only a left click on the icon whose trimmed key is "Notes" opens the dialog.
				// Other icons are only re-raised.
				if(iconKey.Trim().Equals("Notes")) 
				{
					NotesDialog notesDlg = new NotesDialog();
					DialogResult result = notesDlg.ShowNoteDialogText(sender.Notes);
					if(result == DialogResult.OK) 
					{
						string notes = notesDlg.NotesText.Trim();
						// Text that is all whitespace counts as empty and clears the notes.
						// Otherwise the untrimmed text is stored. The icon is added or removed on
						// all selected cells, but only the sender's day is saved.
						if(notes == "") 
						{
							sender.Notes = "";
							sender.CalendarDayObject.Notes = "";
							myMonthCalendar1.RemoveIconFromSelectedCells(IconTypes.Notes);
						}
						else 
						{
							sender.Notes = notesDlg.NotesText;
							sender.CalendarDayObject.Notes = notesDlg.NotesText;
							myMonthCalendar1.AddIconToSelectedCells(IconTypes.Notes);
						}

						m_oDataAccess.SaveWorkCalendarDay(sender.CalendarDayObject);
					}
				}
			}

			if(IconMouseDown != null) IconMouseDown(sender, iconKey, e);
		}

		private void OnDateClicked(object sender, System.EventArgs e)
		{
			if(DateClicked!= null) DateClicked(sender, e);
		}

		private void onDateShiftClicked(Cell sender, Shift shift, System.EventArgs e)
		{
			if(DateShiftClicked!= null) DateShiftClicked(sender, shift, e);
		}

		private void OnDateDoubleClicked(object sender, System.EventArgs e)
		{
			if(DateDoubleClicked!= null) DateDoubleClicked(sender, e);
		}

		private void onDateShiftDoubleClicked(Cell sender, Shift shift, System.EventArgs e)	
		{
			// Subscribers are notified before the dialog opens. The dialog gets the shift, its
			// owner, and every shift instance stored for this cell's day.
			if(DateShiftDoubleClicked!= null) DateShiftDoubleClicked(sender, shift, e); 
			// Shift Instance for this day is save here
			AddShiftDialog dlg = new AddShiftDialog ();
			ShiftCollection shList = m_oDataAccess.GetShiftInstances(sender.CalendarDayObject.ID);

			dlg.Initialize(m_oDataAccess, shift, shift.ShiftOwnerID, shift.ShiftOwnerType, shList);
			DialogResult result = dlg.ShowDialog(this);

			if(result == DialogResult.OK) 
			{
					// On OK, the shift returned by the dialog is saved. The cell's shift list is
					// then reloaded from storage rather than edited in place, and the cell
					// repaints.
					shift = dlg.Shift;
					m_oDataAccess.SaveShiftInstance2(shift);
					sender.Shifts = m_oDataAccess.GetShiftInstances(sender.CalendarDayObject.ID);
					sender.Invalidate(true);
			}
			dlg.Dispose();
		}

		private void OnCellFormatChanged(object sender, System.EventArgs e)	
		{
		}

		private void myMonthCalendar1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
		}

		private void myMonthCalendar_CellDragDrop2(object sender, CellDragEventArgs cde, DragEventArgs de)
		{
			if(MonthViewDragDrop != null) 
			{
				MonthViewDragDrop(sender,cde, de);
			}
		}

		private void myMonthCalendar_CellDragDrop(object data, DragEventArgs e)
		{
			if(MonthCalendarDragDrop != null) 
			{
				MonthCalendarDragDrop(data, e);
			}
		}

		/// <summary>
		/// The four day-type items act on every selected cell. Edit Shift, Notes and Properties act
		/// only on the first selected cell.
		/// </summary>
		private void menuSetAsWorkday_Click(object sender, System.EventArgs e)
		{
			myMonthCalendar1.UpdateCalendarDayTypeOnSelectedCells(CalendarDayType.WorkDay);
		}

		private void menuSetAsWeekend_Click(object sender, System.EventArgs e)
		{
			myMonthCalendar1.UpdateCalendarDayTypeOnSelectedCells(CalendarDayType.Weekend);
		}

		private void menuSetAsHoliday_Click(object sender, System.EventArgs e)
		{
			myMonthCalendar1.UpdateCalendarDayTypeOnSelectedCells(CalendarDayType.Holiday);
		}

		private void menuSetAsFloatingHoliday_Click(object sender, System.EventArgs e)
		{
			myMonthCalendar1.UpdateCalendarDayTypeOnSelectedCells(CalendarDayType.FloatingHoliday);
		}

		private void miEditShift_Click(object sender, System.EventArgs e)
		{
			Cell currentCell = myMonthCalendar1.GetFirstSelectedCell();
			if(currentCell != null)
			{
				EditShiftInstanceForm editShiftDialog = new EditShiftInstanceForm();
				// The dialog is given the data access and the day ID. Its result is ignored, and
				// the shifts are reloaded and repainted whether it was accepted or cancelled.
				editShiftDialog.Initialize(m_oDataAccess, currentCell.CalendarDayObject.ID);
				editShiftDialog.ShowDialog(this);
				editShiftDialog.Dispose();
				currentCell.Shifts = m_oDataAccess.GetShiftInstances(currentCell.CalendarDayObject.ID);
				currentCell.Invalidate(true);
			}
		}

		private void menuNotes_Click(object sender, System.EventArgs e)
		{
			Cell currentCell = myMonthCalendar1.GetFirstSelectedCell();
			if(currentCell != null) 
			{
				NotesDialog notesDlg = new NotesDialog();
				DialogResult result = notesDlg.ShowNoteDialogText(currentCell.Notes);
				if(result == DialogResult.OK) 
				{
					// Unlike the Notes icon path, the text is passed untrimmed to the inner
					// calendar, which handles storing it and setting the icon.
					myMonthCalendar1.UpdateNotesOnFirstSelectedCell(notesDlg.NotesText);
				}
			}
		}

		private void menuProperties_Click(object sender, System.EventArgs e)
		{
			Cell currentCell = myMonthCalendar1.GetFirstSelectedCell();
			if(currentCell != null) 
			{
				DayPropertiesDialog dlg = new DayPropertiesDialog();
				DialogResult result = dlg.ShowDateProperties(currentCell);
				if(result == DialogResult.OK) 
				{
					// The cell returned by the dialog replaces the local reference, so the day
					// type and day object below are read from it.
					currentCell =  dlg.Cell;	// For DayType

						// The holiday icon is added or removed on all selected cells, but only
						// this cell's day object is saved.
						if(currentCell.CellType == CalendarDayType.Holiday)
						{
							myMonthCalendar1.AddIconToSelectedCells(IconTypes.Holiday);
						}
						else
						{ 
							myMonthCalendar1.RemoveIconFromSelectedCells(IconTypes.Holiday);
						}
					
					m_oDataAccess.SaveWorkCalendarDay(currentCell.CalendarDayObject);

					// Change the color according to dayType
					ChangeCellColor(currentCell, dlg.Cell.BackColor, dlg.Cell.ForeColor);
				}
			}
		}

		#endregion


	}
}
