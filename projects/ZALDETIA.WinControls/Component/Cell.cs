/*
 * A WinForms control that draws one calendar day and turns mouse and drag input on it into events.
 * The top headHeight pixels hold the day number, right-aligned, and the icons from Images, laid
 * left to right. The remaining height is split evenly into one band per entry in Shifts. Mouse
 * down and drop both map a Y position to a band index in m_iSelectedShift, which Click,
 * DoubleClick and CellDragDrop then report. CellType and Locked choose colours from the CellFormat
 * through ChangeCellStyle. A hidden read-only RichTextBox stores Text and forwards its own mouse
 * events as the cell's.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls.Component
{
	public class Cell : System.Windows.Forms.Control
	{
		/// <summary>
		/// CellPropertiesChanged is raised only by the Text and CellFormat setters, and only when
		/// the value actually changes.
		/// </summary>
		public event EventHandler CellPropertiesChanged;
		public event EventHandler AfterSelected;
		public event MouseEventHandler CellMouseDown;
		public event MouseEventHandler CellMouseUp;
		public event EventHandler CellClick;
		public event ShiftMouseEventHandler CellShiftClick;
		public event EventHandler CellDoubleClick;
		public event ShiftMouseEventHandler CellShiftDoubleClick;
		public event EventHandler AfterLocked;
		public event EventHandler AfterUnlocked;
		public event IconMouseEventHandler IconMouseDown;
		public event System.Windows.Forms.DragEventHandler CellDragEnter;
		public event System.Windows.Forms.DragEventHandler CellDragDrop;
		public event System.Windows.Forms.DragEventHandler CellDragDrop2;

		private CellFormat cellformat;
		private bool selected;
		private bool locked;
		private bool mouseover;
		private int cellIndex;
		private CalendarDay m_oCalendarDay;
		/// <summary>
		/// Starts empty, but the setter accepts null, so every reader checks for null before using
		/// Count.
		/// </summary>
		private ShiftCollection m_oShifts = new ShiftCollection();
		private DateTime cellDate;
		private CalendarDayType cellType;
		private System.Windows.Forms.RichTextBox richText;
		private System.Windows.Forms.Panel panelText;
		private string notes;
		/// <summary>
		/// Values are drawn as header icons and keys are returned by icon hit tests. Both go by
		/// Hashtable enumeration order, so an index means the same entry in GetImageAt,
		/// GetKeyImageAt and DrawCell while the table is unchanged.
		/// </summary>
		private System.Collections.Hashtable images;
		/// <summary>
		/// Header height in pixels; shift bands start below it, icons are sized from it, and
		/// OnResize puts the text panel 2 pixels under it.
		/// </summary>
		private int headHeight = 14;
		/// <summary>
		/// Index into m_oShifts of the band last hit, or -1 for none. OnMouseDown and OnDragDrop
		/// write it directly without repainting; only the SelectedShift setter invalidates.
		/// </summary>
		private int m_iSelectedShift;
	
		public Cell() : this(new CellFormat())
		{		
		}

		/// <summary>
		/// cellformat must be assigned before the CellType assignment, because that setter calls
		/// ChangeCellStyle, which reads colours from it.
		/// </summary>
		public Cell(CellFormat format)
		{
			this.InitializeComponent();		
		
			this.cellformat = format;
			this.AllowDrop = true;

			images = new System.Collections.Hashtable();

			this.cellDate = DateTime.Today;
			this.cellIndex = -1;
			this.CellType = CalendarDayType.WorkDay;
			this.m_iSelectedShift = -1;
			// InitializeComponent leaves the panel visible; hiding it here means Text is stored in
			// the RichTextBox but not shown.
			this.panelText.Visible = false;
		}

		private void InitializeComponent()
		{
			this.panelText = new System.Windows.Forms.Panel();
			this.richText = new System.Windows.Forms.RichTextBox();
			this.panelText.SuspendLayout();
			this.SuspendLayout();

			this.panelText.Controls.AddRange(new System.Windows.Forms.Control[] {this.richText});
			this.panelText.Name = "panelText";
			this.panelText.TabIndex = 1;
			this.panelText.Left = 0;
			this.panelText.Visible = true;
			this.panelText.BackColor = Color.Blue;
			
			this.richText.BackColor = this.BackColor;
			this.richText.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.richText.Dock = System.Windows.Forms.DockStyle.Fill;
			this.richText.Name = "richText";
			this.richText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
			this.richText.TabIndex = 0;
			this.richText.Text = "";
			this.richText.ReadOnly = true;
			this.richText.MouseDown += new MouseEventHandler(OnRichTextBoxMouseDown);
			this.richText.LinkClicked += new LinkClickedEventHandler(this.OnRichTextLinkClicked);
			this.richText.Click += new EventHandler(this.OnRichTextClicked);

			this.Controls.AddRange(new System.Windows.Forms.Control[] {this.panelText});
			this.Name = "Cell";			
			this.panelText.ResumeLayout(false);
			this.ResumeLayout(false);
			
		}


		/// <summary>
		/// Specifies the note of the Cell.  It is different from the Text property because
		/// of speed issue.  The Text property uses RichTextBox, specifying a new
		/// string (even zero length) will write to the memory.  If the Calendar has many
		/// workday, switching shift becomes an issue.  Hence, we need to avoid writing 
		/// blank to the RichText.   
		/// </summary>
		public string Notes
		{
			// A plain field: unlike Text it never touches the RichTextBox, raises no event and
			// causes no repaint.
			get { return this.notes; }
			set { this.notes = value; }

		}

		public System.Collections.Hashtable Images
		{
			get
			{
				return this.images;
			}
		}

		

		public CalendarDayType CellType
		{
			get { return this.cellType; }
			// Restyles and repaints on every assignment, even when the value is unchanged.
			set
			{
				cellType = value;
				this.ChangeCellStyle(value);
				this.Invalidate();
			}
		}

		public int CellIndex
		{
			get { return this.cellIndex; }
			set { this.cellIndex = value; }
		}

		public DateTime CellDate
		{
			get { return this.cellDate; }
			// No repaint is requested, so a new day number appears on the next paint.
			set 
			{

				if (cellDate != value)
				{
					this.cellDate = value;
				}
			}
		}

		public override string Text
		{
			get {return this.richText.Text; }
			// The RichTextBox holds the value. A change is also copied to base.Text, raises
			// CellPropertiesChanged and repaints, while an equal string is ignored.
			set {
				if(richText.Text != value)
				{
				richText.Text = value;
				base.Text = value;
				this.OnCellPropertiesChanged(EventArgs.Empty);
				this.Invalidate();
				}
			}
		}

		public CellFormat CellFormat
		{
			get { return this.cellformat; }
			set
			{
				// Compares references, so an equal but distinct CellFormat still counts as a
				// change. The colours are not reapplied here; they are read on the next
				// ChangeCellStyle call.
				if ((object)cellformat != (object)value)
				{
					this.cellformat =value;
					OnCellPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		public bool Selected
		{
			get
			{
				return this.selected;
			}
			set
			{
				// AfterSelected fires only on a false-to-true change, and no repaint is requested.
				if (selected != value)
				{
					this.selected = value;
					if (value)
					{	
						OnAfterSelected(EventArgs.Empty);
					}
				}
			}
		}

		public bool Locked
		{
			get
			{
				return this.locked;
			}
			set
			{
				// The matching lock or unlock event is raised before restyling. While locked,
				// ChangeCellStyle uses the NoActive colours whatever the CellType.
				if (locked != value)
				{
					this.locked =value;
					if (value)
					{
						if (AfterLocked != null)
							AfterLocked(this,EventArgs.Empty);
					}
					else
					{
						if (AfterUnlocked != null)
							AfterUnlocked(this,EventArgs.Empty);
					}

					this.ChangeCellStyle(this.cellType);


				}
			}
		}

		protected bool MouseOver
		{
			get
			{
				return this.mouseover;
			}
			set
			{
				this.mouseover = value;
			}
		}

		public CalendarDay CalendarDayObject
		{
			get { return m_oCalendarDay; }
			set { m_oCalendarDay = value; }
		}

		public ShiftCollection Shifts
		{
			get { return m_oShifts; }
			set { m_oShifts = value; }
		}

		public int SelectedShift
		{
			get { return this.m_iSelectedShift; }
			set { m_iSelectedShift = value; this.Invalidate(); }
		}

		/// <summary>
		/// Setting BackColor runs OnBackColorChanged, which copies the colour to the text panel and
		/// RichTextBox.
		/// </summary>
		private void ChangeCellStyle(CalendarDayType type)
		{
			if (locked == true)
			{
				this.BackColor = this.cellformat.NoActiveBackColor;
				this.ForeColor = this.cellformat.NoActiveForeColor;
				return;
			}
								
			switch(this.cellType)
			{
				case CalendarDayType.WorkDay :
					this.BackColor = cellformat.WorkDayBackColor;
					this.ForeColor = cellformat.WorkDayForeColor;
					break;
				case CalendarDayType.Weekend :
					this.BackColor = cellformat.WeekendBackColor;
					this.ForeColor = cellformat.WeekendForeColor;
					break;
				case CalendarDayType.Holiday :
					this.BackColor = cellformat.HolidayBackColor;
					this.ForeColor = cellformat.HolidayForeColor;
					break;
				case CalendarDayType.FloatingHoliday :
					this.BackColor = cellformat.FloatingHolidayBackColor;
					this.ForeColor = cellformat.FloatingHolidayForeColor;
					break;
			}

		}
	
		/// <summary>
		/// Clear everything inside the cell.   Normally, when the state of the cell
		/// is changed, we just clear out everything and start from scratch
		/// </summary>
		public void Clear()
		{
			// Fields are written directly, so AfterSelected and AfterUnlocked are not raised and
			// colours are not restyled. Text="" raises CellPropertiesChanged only if there was
			// text, and Controls.Clear removes panelText from the cell.
			this.selected = false;
			this.m_iSelectedShift = -1;
			this.locked = false;
			this.Text = "";
			this.Controls.Clear();
		}


		protected override void OnDragDrop(DragEventArgs e)
		{
			base.OnDragDrop (e);

			// e.X and e.Y arrive in screen coordinates. PointToClient converts them to a Y
			// relative to the cell.
			int y = this.PointToClient(new Point(e.X, e.Y)).Y;

			int iShiftHeight = 0;
			int iShiftStartY = 0;

			int iIndex = -1;

			// Drops on the header, or on a cell with no shifts, raise nothing.
			if (m_oShifts != null && m_oShifts.Count >0 && y > this.headHeight)
			{
				Rectangle rect = this.ClientRectangle;
				// Band lookup: Height 74, headHeight 14 and 3 shifts give bands 20 high starting
				// at 14, 34 and 54. For y=40 the loop moves to index 0 (start 34), then index 1
				// (start 54) and stops. A y on a boundary, such as 34, belongs to the upper band.
				iShiftHeight = (rect.Height - this.headHeight)/ m_oShifts.Count;
				iShiftStartY = rect.Y + this.headHeight;
				while (iShiftStartY < y && iIndex < m_oShifts.Count)
				{
					iIndex ++;
					iShiftStartY += iShiftHeight;
				}

				// Pixels left over by the integer division sit past the last band and can push the
				// index to Count. Example: Height 76, y=75 gives index 3, which is clamped to 2.
				if (iIndex >= m_oShifts.Count)
					iIndex = m_oShifts.Count - 1;

				m_iSelectedShift = iIndex;


				MasterDropData mdata = new MasterDropData();
				// The drag data is read as an int and becomes MasterID.
				mdata.MasterID = Convert.ToInt32(e.Data.GetData(typeof(int)));
				mdata.DestinationCell = this;
				mdata.DestinationShift = m_oShifts[m_iSelectedShift];
                if (this.CellDragDrop != null)
                {
                    // The MasterDropData is passed as the sender, not the cell.
                    this.CellDragDrop(mdata, e);			
                }
			}		
		}


		protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{		
			// Capture stays set until mouse up. OnMouseMove uses it to start a drag.
			this.Capture = true;

			if (CellMouseDown != null)			
				CellMouseDown(this,e);	

			// check whether the user is clicking an icon, then fire an event
			string id = this.IsIconPosition(e.X, e.Y);
			// IsIconPosition returns "" when the point is not on an icon.
			if (id != "" && this.IconMouseDown != null)
			{
				this.IconMouseDown(this,id,e);
			}	

			
			// Reset first, so a press on the header or on a cell without shifts leaves no shift
			// for OnClick and OnDoubleClick.
			m_iSelectedShift = -1;

			if (m_oShifts != null && m_oShifts.Count >0 && e.Y > this.headHeight)
			{
				Rectangle rect = this.ClientRectangle;
				// Same band arithmetic as OnDragDrop and DrawCell; a change to one must be made in
				// all three to keep hit tests and drawing aligned.
				int iShiftHeight = (rect.Height - this.headHeight)/ m_oShifts.Count;
				int iShiftStartY = rect.Y + this.headHeight;
				int iIndex = -1;
				while (iShiftStartY < e.Y && iIndex < m_oShifts.Count)
				{
					iIndex ++;
					iShiftStartY += iShiftHeight;
				}

				if (iIndex >= m_oShifts.Count)
					iIndex = m_oShifts.Count - 1;

				m_iSelectedShift = iIndex;
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);			
			if (this.Capture)
			{
				// Any move while the button is held starts a drag carrying the cell's date, and
				// DoDragDrop does not return until the drag ends.
				this.DoDragDrop(this.cellDate, System.Windows.Forms.DragDropEffects.All);
			}
		}


		protected override void OnMouseUp(System.Windows.Forms.MouseEventArgs e)
		{
			this.Capture = false;
			if (CellMouseUp != null)
				CellMouseUp(this,e);
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			this.mouseover =true;
		}

		protected override void OnClick(EventArgs e)
		{			
			// Sets the field directly instead of going through Selected, so AfterSelected is not
			// raised and no repaint happens. The shift event uses the band chosen by the preceding
			// mouse down.
			this.selected = true;
			if (CellClick != null)
				CellClick(this,e);			
		
			if (CellShiftClick != null && m_iSelectedShift >= 0)
			{
				CellShiftClick(this, m_oShifts [m_iSelectedShift], e);					
			}
			
		}

		protected override void OnDoubleClick(EventArgs e)
		{
			this.selected = true;
			if (CellDoubleClick != null)
				CellDoubleClick(this,e);		

			if (CellShiftDoubleClick != null && m_iSelectedShift >= 0)
			{
				CellShiftDoubleClick(this, m_oShifts [m_iSelectedShift], e);					
			}
		}					

		protected override void OnMouseLeave(EventArgs e)
		{
			this.mouseover = false;
		}

		protected void OnAfterSelected(EventArgs e)
		{
			if (AfterSelected != null)
				AfterSelected(this,EventArgs.Empty);
		}

		protected void OnCellPropertiesChanged(EventArgs e)
		{
			if (CellPropertiesChanged != null)
				CellPropertiesChanged(this,EventArgs.Empty);		
		}
	
		
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint (e);

			this.DrawCell(e.Graphics);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			
			// The text area fills the width and everything below the header plus a 2-pixel gap.
			Size textBoxSize = new Size(Width,Height-this.headHeight-2);

			this.panelText.SuspendLayout();
			this.panelText.Location = new Point(0, this.headHeight+2);
			this.panelText.Size = textBoxSize;
			this.richText.Size = textBoxSize;
			this.panelText.ResumeLayout(false);
		}

		protected override void OnBackColorChanged(EventArgs e)
		{
			base.OnBackColorChanged (e);
			this.panelText.BackColor = this.BackColor;  
			this.richText.BackColor = this.BackColor;
		}

		private void DrawCell(Graphics g)
		{
			Rectangle rect = this.ClientRectangle;
			// One pixel is taken off each side so the selection border drawn with DrawRectangle
			// stays inside the client area.
			rect.Width = Width-1;
			rect.Height = Height-1;
		
			Rectangle rectDay = new Rectangle(rect.X, rect.Y, rect.Width, this.headHeight);
		
			Brush brush = new SolidBrush(this.BackColor);
			Brush fontbrush = new SolidBrush(this.ForeColor);

			g.FillRectangle(brush, rect);

			if (this.selected)
			{
				// Selection replaces both brushes; the old ones are disposed first and the
				// replacements are disposed at the end of the method.
				brush.Dispose();
				fontbrush.Dispose();
				brush = new SolidBrush(this.cellformat.SelectionBackColor);
				fontbrush = new SolidBrush(this.cellformat.SelectionForeColor);
			
				g.FillRectangle(brush, rect);
				using (Pen pen = new Pen(this.CellFormat.SelectionBorderColor))
					g.DrawRectangle(pen, rect);
			}

            StringFormat m_oStringFormat = new StringFormat();
            m_oStringFormat.Alignment = StringAlignment.Far;
            m_oStringFormat.LineAlignment = StringAlignment.Center;

            g.DrawString(cellDate.Day.ToString(), Font, fontbrush, rectDay, m_oStringFormat);

			int iImageCount = this.images.Count;
			// Icons are squares of headHeight-2 pixels at x=2+size*i, y=1. A value that is not an
			// Image is skipped but still takes its slot, matching the slot arithmetic in
			// IsIconPosition.
			int iImageWidth = this.headHeight -2;

			int y = 1;
			int x0 = 2;

			if (iImageCount > 0)
			{
				int i = 0;
				System.Collections.IEnumerator EnumeratorImage = images.Values.GetEnumerator();

				while (EnumeratorImage.MoveNext())
				{
					Image imageIcon = EnumeratorImage.Current as Image;

					if (imageIcon != null)
					{
						g.DrawImage(imageIcon,x0+iImageWidth*i,y,iImageWidth,iImageWidth);
					}

					i++;
				}
			}

			if(this.m_oShifts != null && this.m_oShifts.Count >0)
			{
				// Band height comes from the full client height, as in the mouse and drop lookups,
				// not from the 1-pixel-reduced rect.
				int iShiftHeight = (this.ClientRectangle.Height - this.headHeight)/ m_oShifts.Count;
				int iShiftStartY = rect.Y + this.headHeight;

				Font shiftFont = new Font (Font.FontFamily, Font.Size - 2, Font.Style);
				Rectangle selectedShiftRect = Rectangle.Empty;
				for (int i = 0; i < m_oShifts.Count; i ++)
				{
					Rectangle shiftIconRect = new Rectangle(rect.X + 1,iShiftStartY,iShiftHeight,iShiftHeight);	
					// A shift icon is drawn 10x10 and centred vertically; without one, a square of
					// band height is filled with the shift colour instead.
					Rectangle shiftIconOnlyRect = new Rectangle(rect.X + 1, iShiftStartY + iShiftHeight/2 - 5, 10, 10);
					Rectangle shiftTextRect = new Rectangle(rect.X + 1 + 10, iShiftStartY, 
                        rect.Width - 2 - 10, iShiftHeight);
					Rectangle shiftRect = new Rectangle(rect.X + 1, iShiftStartY, rect.Width - 2, iShiftHeight);

					iShiftStartY += iShiftHeight;
			
					Brush shiftBrush;
					if (m_oShifts[i].ShiftColor != Color.Empty)
						shiftBrush = new SolidBrush(m_oShifts[i].ShiftColor);
					else
                        shiftBrush = new SolidBrush(this.cellformat.ShiftColor);
										
					g.FillRectangle(shiftBrush,shiftRect);

					if (m_oShifts[i].ShiftIcon != null)
						g.DrawIcon(m_oShifts[i].ShiftIcon,shiftIconOnlyRect);
					else
						g.FillRectangle(shiftBrush,shiftIconRect);

					g.DrawString(m_oShifts[i].Description, shiftFont, fontbrush, shiftTextRect, m_oStringFormat);
					shiftBrush.Dispose();

					if (i == m_iSelectedShift)
					{
						selectedShiftRect = new Rectangle(shiftRect.X, shiftRect.Y, shiftRect.Width, shiftRect.Height);
					}
				}

				shiftFont.Dispose();

				// The selected band's border is drawn after every band is filled, so later bands
				// cannot paint over it.
				if (selectedShiftRect != Rectangle.Empty)
				{
					using (Pen pen = new Pen(this.CellFormat.SelectionShiftBorderColor))
						g.DrawRectangle(pen, selectedShiftRect);
				}

			}
			
			m_oStringFormat.Dispose ();
			fontbrush.Dispose ();
			brush.Dispose ();
		}

		private void OnRichTextBoxMouseDown(object sender, MouseEventArgs e)
		{
			// Mirrors the cell's mouse down, but the coordinates are relative to the RichTextBox,
			// and no icon or shift lookup is done.
			this.Capture = true;

			if (CellMouseDown != null)			
				CellMouseDown(this,e);
           
		}

		private void OnRichTextClicked(object sender, EventArgs e)
		{
			
			if (CellClick != null)
				CellClick(this,e);
		}

		
		private void OnRichTextLinkClicked(object sender, System.Windows.Forms.LinkClickedEventArgs e)
		{
			try
			{
				// The link text is passed to the shell to open; any exception is discarded.
				System.Diagnostics.Process.Start(e.LinkText);
			}
			catch{}

		}


		


		public Image GetImageAt(int index)
		{
			// Walks the values in enumeration order; returns null for a negative or too-large
			// index.
			int i = 0;
			System.Collections.IEnumerator EnumeratorImage = images.Values.GetEnumerator();

			while (EnumeratorImage.MoveNext())
			{
				if (i == index) 
					return (Image)EnumeratorImage.Current;

				i++;
			}

			return null;
		}

        public string GetKeyImageAt(int index)
        {

            // Walks the keys in the same order as GetImageAt, returning "" when the index is out
            // of range.
            int i = 0;
            System.Collections.IEnumerator EnumeratorImage = images.Keys.GetEnumerator();

            while (EnumeratorImage.MoveNext())
            {
                if (i == index)
                    return EnumeratorImage.Current.ToString();

                i++;
            }

            return "";
        }


		/// <summary>
		/// Returns the key of the icon under the point, or "". With headHeight 14 icons are 12 wide
		/// and y must be 1 to 13. x=20 misses icon 0 (2..14) and hits icon 1 (14..26). The shared
		/// edge x=14 goes to icon 0, which is tested first.
		/// </summary>
		private string IsIconPosition(int x, int y)
		{
			int iCount = this.images.Count;
			if (iCount == 0)
				return "";
		
			int x0  = 2;
			int y0  = 1;
			int height = headHeight - 2;

			if (y < y0 || y > y0 + height)	return "";

			for (int i = 0; i < iCount ; i ++)
			{
				int x1  = x0 + height*i;
				int x2  = x1 + height;

				if ( x < x1)
					break;
				
				if (x >= x1 && x <= x2)
					return this.GetKeyImageAt(i);
			}
		
			return "";
		}


		#region IDataObject Members

		/// <summary>
		/// Each GetData overload returns the cell itself whatever the format, and GetDataPresent
		/// reports every format as present.
		/// </summary>
		public object GetData(string format)
		{			
			return this;
		}

		public object GetData(Type format)
		{
			return this;
		}

		public object GetData(string format, bool autoConvert)
		{
			return this;
		}

		public bool GetDataPresent(string format)
		{
			return true;
		}


		#endregion
	}
}
