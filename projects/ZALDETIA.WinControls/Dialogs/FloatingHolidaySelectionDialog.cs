// Written from its caller, SetupDaysForm: picks a floating holiday (the first to
// fourth or last weekday of a month) and its description; the caller saves SelectedFloatingHoliday.
using System;
using System.Globalization;
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class FloatingHolidaySelectionDialog : CalendarEditDialog
	{
		private ComboBox cboWeek, cboDayOfWeek, cboMonth;
		private TextBox txtDescription;
		public FloatingHoliday SelectedFloatingHoliday;

		public FloatingHolidaySelectionDialog() : base("Floating Holiday") { }

		/// <summary>A null holiday starts a new one.</summary>
		public void Initialize(ICalendarDataAccess da, FloatingHoliday day)
		{
			if (day == null)
			{
				day = new FloatingHoliday();
				day.Month = 1;
			}
			SelectedFloatingHoliday = day;
			cboWeek = AddChoice("Week", Enum.GetValues(typeof(FloatingOfMonth)), day.Week);
			cboDayOfWeek = AddChoice("Day", Enum.GetValues(typeof(DayOfWeek)), (DayOfWeek)day.DayOfWeek);
			// MonthNames ends with an empty thirteenth name (the calendar's thirteenth month), which is no month here.
			cboMonth = AddChoice("Month", Array.FindAll(CultureInfo.CurrentCulture.DateTimeFormat.MonthNames, name => name.Length > 0), null);
			cboMonth.SelectedIndex = day.Month - 1;
			txtDescription = AddText("Description", day.Description);
		}

		protected override bool Apply()
		{
			SelectedFloatingHoliday.Week = (FloatingOfMonth)cboWeek.SelectedItem;
			SelectedFloatingHoliday.DayOfWeek = (int)(DayOfWeek)cboDayOfWeek.SelectedItem;
			SelectedFloatingHoliday.Month = cboMonth.SelectedIndex + 1;
			SelectedFloatingHoliday.Description = txtDescription.Text;
			return true;
		}
	}
}
