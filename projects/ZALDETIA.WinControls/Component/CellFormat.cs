// Missing from the first commit: the colours and fonts a calendar cell is drawn with, written from
// its callers (Cell, MyMonthCalendar, and the designer code of SchedulerNET.Modeling's calendar).
// Setting any of them raises CellFormatChanged, which MyMonthCalendar passes on.
using System;
using System.ComponentModel;
using System.Drawing;

namespace ZALDETIA.WinControls.Component
{
	/// <summary>
	/// ExpandableObjectConverter lets a property grid, such as the designer's, show a CellFormat
	/// property as an expandable node of its sub-properties rather than as a single value.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class CellFormat
	{
		/// <summary>
		/// This event is raised on every property set, even when the new value equals the old one,
		/// and it sends EventArgs.Empty without naming the property, so a handler has to reread
		/// whatever values it uses.
		/// </summary>
		public event EventHandler CellFormatChanged;

		/// <summary>
		/// Raises CellFormatChanged and passes the value through. Each setter calls this inside its
		/// own assignment, so the event fires before the field changes, and a handler that reads
		/// the property during the event still gets the old value.
		/// </summary>
		private T Set<T>(T value)
		{
			// With no handler attached, nothing is raised and the value is still returned.
			if (CellFormatChanged != null)
				CellFormatChanged(this, EventArgs.Empty);
			return value;
		}

		/// <summary>
		/// Each property pairs a backing field, which starts at its default, with a setter routed
		/// through Set. A new CellFormat therefore starts with these defaults and raises nothing
		/// until a setter runs.
		/// </summary>
		private Color _BorderColor = Color.Black;
		public Color BorderColor { get { return _BorderColor; } set { _BorderColor = Set(value); } }

		/// <summary>
		/// Each instance creates its own Tahoma 8.5 point Font, and a set stores the reference that
		/// was passed in.
		/// </summary>
		private Font _Font = new Font("Tahoma", 8.5F);
		public Font Font { get { return _Font; } set { _Font = Set(value); } }

		private ContentAlignment _TextAlignment = ContentAlignment.MiddleCenter;
		public ContentAlignment TextAlignment { get { return _TextAlignment; } set { _TextAlignment = Set(value); } }

		private Color _WorkDayBackColor = Color.WhiteSmoke;
		public Color WorkDayBackColor { get { return _WorkDayBackColor; } set { _WorkDayBackColor = Set(value); } }

		private Color _WorkDayForeColor = Color.Black;
		public Color WorkDayForeColor { get { return _WorkDayForeColor; } set { _WorkDayForeColor = Set(value); } }

		private Color _WeekendBackColor = Color.AliceBlue;
		public Color WeekendBackColor { get { return _WeekendBackColor; } set { _WeekendBackColor = Set(value); } }

		private Color _WeekendForeColor = Color.Red;
		public Color WeekendForeColor { get { return _WeekendForeColor; } set { _WeekendForeColor = Set(value); } }

		private Color _HolidayBackColor = Color.LightSalmon;
		public Color HolidayBackColor { get { return _HolidayBackColor; } set { _HolidayBackColor = Set(value); } }

		private Color _HolidayForeColor = Color.Red;
		public Color HolidayForeColor { get { return _HolidayForeColor; } set { _HolidayForeColor = Set(value); } }

		private Color _FloatingHolidayBackColor = Color.LightGreen;
		public Color FloatingHolidayBackColor { get { return _FloatingHolidayBackColor; } set { _FloatingHolidayBackColor = Set(value); } }

		private Color _FloatingHolidayForeColor = Color.Teal;
		public Color FloatingHolidayForeColor { get { return _FloatingHolidayForeColor; } set { _FloatingHolidayForeColor = Set(value); } }

		private Color _NoActiveBackColor = Color.LightGray;
		public Color NoActiveBackColor { get { return _NoActiveBackColor; } set { _NoActiveBackColor = Set(value); } }

		private Color _NoActiveForeColor = Color.WhiteSmoke;
		public Color NoActiveForeColor { get { return _NoActiveForeColor; } set { _NoActiveForeColor = Set(value); } }

		private Color _SelectionBackColor = Color.CadetBlue;
		public Color SelectionBackColor { get { return _SelectionBackColor; } set { _SelectionBackColor = Set(value); } }

		private Color _SelectionForeColor = Color.White;
		public Color SelectionForeColor { get { return _SelectionForeColor; } set { _SelectionForeColor = Set(value); } }

		private Color _SelectionBorderColor = Color.Blue;
		public Color SelectionBorderColor { get { return _SelectionBorderColor; } set { _SelectionBorderColor = Set(value); } }

		private Color _SelectionShiftBorderColor = Color.Navy;
		public Color SelectionShiftBorderColor { get { return _SelectionShiftBorderColor; } set { _SelectionShiftBorderColor = Set(value); } }

		private Color _ShiftColor = Color.LightYellow;
		public Color ShiftColor { get { return _ShiftColor; } set { _ShiftColor = Set(value); } }

		private Color _TitleBackColor = Color.Gray;
		public Color TitleBackColor { get { return _TitleBackColor; } set { _TitleBackColor = Set(value); } }

		private Color _TitleForeColor = Color.WhiteSmoke;
		public Color TitleForeColor { get { return _TitleForeColor; } set { _TitleForeColor = Set(value); } }

		/// <summary>
		/// This font has the same face and size as Font but is bold. The two are separate objects,
		/// so setting Font leaves TitleFont unchanged.
		/// </summary>
		private Font _TitleFont = new Font("Tahoma", 8.5F, FontStyle.Bold);
		public Font TitleFont { get { return _TitleFont; } set { _TitleFont = Set(value); } }

	}
}
