/*
 * Keeps a branch's yearly holidays, each a month and day with a description. The dialog shows them
 * in a list view, lets the user edit them, and writes them back over a chosen date range. On Load
 * the stored holidays are read into the list; Add and Delete change only that list. Apply resets
 * every stored holiday to a work day and then saves each listed entry for the range. Load, Add and
 * Apply share one four-column text layout, and Apply converts columns 0 and 2 back into numbers.
 */
namespace ZALDETIA.WinControls
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Data;

	using ZALDETIA.WinControls.Component;
	using ZALDETIA.WinControls.Data;

	public class AddHolidayDialog : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";	
	
		private System.Windows.Forms.HelpProvider hpHelpProvider;

		private DataAccess	m_pDataAccess;
		private string		m_sBranchID;		
		private DateObjectCollection	holidays;
		
		private DaySelectionDialog m_pDaySelectionDialog;

		public AddHolidayDialog()
		{
			InitializeComponent();

			// The help button only shows because InitializeComponent turns off the maximize and
			// minimize boxes. Pressing help then opens the given topic in the help file.
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			this.HelpButton = true;

			this.hpHelpProvider.HelpNamespace				= HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this,	HELP_FILE_TOPIC );
			this.hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);

			holidays = new DateObjectCollection();

			// The begin picker keeps its default of the current date and time. The end is set a
			// year later, so Apply passes its range check without any edits.
			dtpEndDate.Value = System.DateTime.Now.AddYears(1);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
				// The day selection dialog is created lazily and is not held in components, so it
				// has to be disposed here.
				if(m_pDaySelectionDialog != null)
				{
					m_pDaySelectionDialog.Dispose();
				}
			}
			base.Dispose( disposing );
		}		

		#region properties
		public ZALDETIA.WinControls.Data.DataAccess DataAccess
		{
			set{m_pDataAccess = value;}
		}
		public string BranchID
		{
			set{m_sBranchID = value;}
		}
		/// <summary>
		/// This is created on first use and then reused for every Add click.
		/// </summary>
		private DaySelectionDialog DaySelectionDialog
		{
			get
			{
				if(m_pDaySelectionDialog == null)
				{
					m_pDaySelectionDialog = new ZALDETIA.WinControls.DaySelectionDialog();
					m_pDaySelectionDialog.Header = "Holiday";
				}
				return m_pDaySelectionDialog;
			}			
		}
		#endregion

		#region EventHandler
		/// <summary>
		/// Nothing changes unless the day selection dialog returns OK.
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			if(this.DaySelectionDialog.ShowDialog() == DialogResult.OK)
			{
				// For example, 14 March gives mIndex "3", oDate "14" and month "March". The month
				// name follows the current culture.
				DateTime	d	= this.DaySelectionDialog.Date;
				string month	= d.ToString("MMMM");
				
				string mIndex, oDate, desc;
				bool isExist;
				int i;
				
				ListViewItem lvItem;
				
				mIndex= d.Month.ToString();
				oDate = d.Day.ToString();
				desc  = this.DaySelectionDialog.Description;
				
				isExist = false;
				
				// An entry with the same month number and day is not added twice, even if its
				// description differs.
				for(i=0; i<this.lvHolidays.Items.Count; i++)
				{
					// The check compares text, not numbers. This works only because Load and Add
					// both write plain, unpadded integers with ToString.
					if(this.lvHolidays.Items[i].SubItems[0].Text == mIndex &&
					   this.lvHolidays.Items[i].SubItems[2].Text == oDate)
					{
						isExist = true;
						break;
					}
				}
				
				if(!isExist)
				{	
					// The column order must match what Apply parses. Column 0 is the hidden month
					// number (width 0), 1 is the month name, 2 is the day and 3 is the
					// description.
					string[] items = new string[4];
					
					items[0] = mIndex;
					items[1] = month;
					items[2] = oDate;
					items[3] = desc;
				
					// The list has ascending sorting, which compares the item text in column 0 as
					// strings. So month "10" appears before month "2".
					lvItem               = new ListViewItem(items);
				
					this.lvHolidays.Items.Add(lvItem);
				}
			}
		}

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if(this.lvHolidays.SelectedItems.Count > 0)
			{
				// MultiSelect is off, so at most one item is removed per click.
				for(int i=0; i<this.lvHolidays.SelectedItems.Count; i++)
				{
					this.lvHolidays.SelectedItems[i].Remove();			
				}
			}
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{			
			// The gap includes the time of day, so an end equal to or before the begin is refused.
			// For example, begin 10:00 and end 11:00 on the same day gives about 0.04 days and
			// passes.
			if (dtpEndDate.Value.Subtract(dtpBeginDate.Value).TotalDays <= 0)
			{
				MessageBox.Show(this,"Cannot apply holidays on this range","Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
				return;
			}
			
			this.Cursor = Cursors.WaitCursor;

			int result;
					
			// When no DataAccess was given, nothing is reset or saved, but the cursor is still
			// restored below.
			if(m_pDataAccess != null)
			{
				DataSet workDate;
				
				// Every stored holiday for the branch is first turned back into a work day, and
				// only then are the listed entries saved. This way, an entry deleted from the list
				// does not stay a holiday.
				workDate = m_pDataAccess.GetAllHolidays( m_sBranchID );
				
				// An empty result set with no tables skips the reset and goes straight to saving
				// the list.
				if(workDate.Tables.Count > 0)
				{
					int count = workDate.Tables[0].Rows.Count;
					
					for(int i=0; i<count; i++)
					{
						DataRow row			= workDate.Tables[0].Rows[i];
						// Each stored holiday is rebuilt from its Year, Month and Day columns so
						// that it can be passed back to AddDay as a full date.
						DateTime date		= new DateTime(Convert.ToInt32(row["Year"]), Convert.ToInt32(row["Month"]) , Convert.ToInt32(row["Day"]));
						
						result = m_pDataAccess.AddDay(m_sBranchID, date, WorkDayType.WorkDay, "", "");
						
						// A failed reset shows one message for that row, and the loop goes on to
						// the remaining rows.
						if(result == -1)
						{
							MessageBox.Show(this,"Database unhandler exception occure in 'AddDay'!!","Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
						}
					}
				}

				int itemCount			= lvHolidays.Items.Count;
				int mIndex, oDate;
				string desc;
				
				// Any AddHoliday call that returns -1 marks the whole run as failed. The other
				// entries are still attempted, and only one message is shown afterwards.
				result = 0;
				
				for(int i=0; i<lvHolidays.Items.Count; i++)
				{
					// These columns are read back as integers in the layout that Add and Load
					// write.
					mIndex		= Convert.ToInt32(lvHolidays.Items[i].SubItems[0].Text);
					oDate		= Convert.ToInt32(lvHolidays.Items[i].SubItems[2].Text);					
					desc		= lvHolidays.Items[i].SubItems[3].Text;
					
					// The year is fixed at 1 so that only the month and day carry meaning; the
					// begin and end pickers decide which years the holiday covers.
					if(m_pDataAccess.AddHoliday(
						m_sBranchID,
						new DateTime(1,mIndex,oDate),
						desc,
						this.dtpBeginDate.Value,
						this.dtpEndDate.Value) == -1)
					{
						result = -1;
					}
				}
				
				if(result == -1)
				{
					MessageBox.Show(this,"Database unhandle exception occure!","Error",MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
						
			this.Cursor = Cursors.Default;
		}

		private void AddHolidayDialog_Load(object sender, System.EventArgs e)
		{			
			// DataAccess and BranchID must be set before the dialog is shown, because Load uses
			// them without a null check.
			DataSet dataSet = m_pDataAccess.GetHolidays(m_sBranchID);
			
			// Clearing first means the list holds only what was just read, not entries left from
			// an earlier load.
			this.lvHolidays.Items.Clear();
			
			if(dataSet.Tables.Count>0)
			{
				int count = dataSet.Tables[0].Rows.Count;
						
				for(int i=0; i<count; i++)
				{
					DataRow row 			 = dataSet.Tables[0].Rows[i];
					ListViewItem lvItem;
					
					DateTime oDate;
					oDate = DateTime.Now;
					
					// The current year is only used to build a date from which the month name is
					// read.
					oDate = new DateTime(oDate.Year, Convert.ToInt32(row["Month"]),Convert.ToInt32(row["Day"]));
					
					string[] items = new string[4];
						
					items[0] = oDate.Month.ToString();
					items[1] = oDate.ToString("MMMM");
					items[2] = oDate.Day.ToString();
					// The description is trimmed before it is shown, so padding from the stored
					// value does not appear in the list.
					items[3] = row["Description"].ToString().Trim();
					
					lvItem = new ListViewItem(items);
				
					this.lvHolidays.Items.Add(lvItem);
				}
			}
		}

		#endregion

		#region Auto Code	

		/// <summary>
		/// Builds the layout: a Holidays group with the list and its Add and Delete buttons, an
		/// Apply group with the two date pickers, and a Close button. Close is the cancel button,
		/// so Escape also closes the dialog.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnClose = new System.Windows.Forms.Button();
			this.gbApply = new System.Windows.Forms.GroupBox();
			this.dtpEndDate = new System.Windows.Forms.DateTimePicker();
			this.dtpBeginDate = new System.Windows.Forms.DateTimePicker();
			this.lblEndDate = new System.Windows.Forms.Label();
			this.lblBeginDate = new System.Windows.Forms.Label();
			this.btnApply = new System.Windows.Forms.Button();
			this.gbHolidays = new System.Windows.Forms.GroupBox();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnAdd = new System.Windows.Forms.Button();
			this.lvHolidays = new System.Windows.Forms.ListView();
			this.chMonthIndex = new System.Windows.Forms.ColumnHeader();
			this.chMonth = new System.Windows.Forms.ColumnHeader();
			this.chDay = new System.Windows.Forms.ColumnHeader();
			this.chDescription = new System.Windows.Forms.ColumnHeader();
			this.gbApply.SuspendLayout();
			this.gbHolidays.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(296, 336);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(80, 24);
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "Close";
			// 
			// gbApply
			// 
			this.gbApply.Controls.AddRange(new System.Windows.Forms.Control[] {
																				  this.dtpEndDate,
																				  this.dtpBeginDate,
																				  this.lblEndDate,
																				  this.lblBeginDate,
																				  this.btnApply});
			this.gbApply.Location = new System.Drawing.Point(8, 184);
			this.gbApply.Name = "gbApply";
			this.gbApply.Size = new System.Drawing.Size(368, 136);
			this.gbApply.TabIndex = 1;
			this.gbApply.TabStop = false;
			this.gbApply.Text = "Apply";
			// 
			// dtpEndDate
			// 
			this.dtpEndDate.Location = new System.Drawing.Point(112, 64);
			this.dtpEndDate.Name = "dtpEndDate";
			this.dtpEndDate.Size = new System.Drawing.Size(232, 20);
			this.dtpEndDate.TabIndex = 1;
			// 
			// dtpBeginDate
			// 
			this.dtpBeginDate.Location = new System.Drawing.Point(112, 32);
			this.dtpBeginDate.Name = "dtpBeginDate";
			this.dtpBeginDate.Size = new System.Drawing.Size(232, 20);
			this.dtpBeginDate.TabIndex = 0;
			// 
			// lblEndDate
			// 
			this.lblEndDate.Location = new System.Drawing.Point(16, 64);
			this.lblEndDate.Name = "lblEndDate";
			this.lblEndDate.Size = new System.Drawing.Size(88, 16);
			this.lblEndDate.TabIndex = 3;
			this.lblEndDate.Text = "End Date :";
			// 
			// lblBeginDate
			// 
			this.lblBeginDate.Location = new System.Drawing.Point(16, 32);
			this.lblBeginDate.Name = "lblBeginDate";
			this.lblBeginDate.Size = new System.Drawing.Size(88, 16);
			this.lblBeginDate.TabIndex = 2;
			this.lblBeginDate.Text = "Begin Date :";
			// 
			// btnApply
			// 
			this.btnApply.Location = new System.Drawing.Point(272, 96);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(72, 24);
			this.btnApply.TabIndex = 2;
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// gbHolidays
			// 
			this.gbHolidays.Controls.AddRange(new System.Windows.Forms.Control[] {
																					 this.btnDelete,
																					 this.btnAdd,
																					 this.lvHolidays});
			this.gbHolidays.Location = new System.Drawing.Point(8, 8);
			this.gbHolidays.Name = "gbHolidays";
			this.gbHolidays.Size = new System.Drawing.Size(368, 160);
			this.gbHolidays.TabIndex = 0;
			this.gbHolidays.TabStop = false;
			this.gbHolidays.Text = "Holidays";
			// 
			// btnDelete
			// 
			this.btnDelete.Location = new System.Drawing.Point(256, 120);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(88, 24);
			this.btnDelete.TabIndex = 4;
			this.btnDelete.Text = "Delete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(24, 120);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(88, 24);
			this.btnAdd.TabIndex = 3;
			this.btnAdd.Text = "Add...";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// lvHolidays
			// 
			this.lvHolidays.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						 this.chMonthIndex,
																						 this.chMonth,
																						 this.chDay,
																						 this.chDescription});
			this.lvHolidays.FullRowSelect = true;
			this.lvHolidays.Location = new System.Drawing.Point(24, 24);
			this.lvHolidays.MultiSelect = false;
			this.lvHolidays.Name = "lvHolidays";
			this.lvHolidays.Size = new System.Drawing.Size(320, 88);
			this.lvHolidays.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lvHolidays.TabIndex = 0;
			this.lvHolidays.View = System.Windows.Forms.View.Details;
			// 
			// chMonthIndex
			// 
			this.chMonthIndex.Text = "";
			this.chMonthIndex.Width = 0;
			// 
			// chMonth
			// 
			this.chMonth.Text = "Month";
			this.chMonth.Width = 100;
			// 
			// chDay
			// 
			this.chDay.Text = "Day";
			// 
			// chDescription
			// 
			this.chDescription.Text = "Description";
			this.chDescription.Width = 120;
			// 
			// AddHolidayDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(386, 375);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.gbHolidays,
																		  this.gbApply,
																		  this.btnClose});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AddHolidayDialog";
			this.ShowInTaskbar = false;
			this.Text = "Add Holidays";
			this.Load += new System.EventHandler(this.AddHolidayDialog_Load);
			this.gbApply.ResumeLayout(false);
			this.gbHolidays.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.GroupBox gbApply;
		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Label lblBeginDate;
		private System.Windows.Forms.Label lblEndDate;
		private System.Windows.Forms.DateTimePicker dtpBeginDate;
		private System.Windows.Forms.DateTimePicker dtpEndDate;
		private System.Windows.Forms.GroupBox gbHolidays;
		private System.Windows.Forms.ColumnHeader chDescription;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.ListView lvHolidays;
		private System.Windows.Forms.ColumnHeader chDay;
		private System.Windows.Forms.ColumnHeader chMonth;
		private System.Windows.Forms.ColumnHeader chMonthIndex;
		/// <summary>
		/// This stays null unless designer components are added; Dispose checks it before
		/// disposing.
		/// </summary>
		private System.ComponentModel.Container components = null;
	}
}
