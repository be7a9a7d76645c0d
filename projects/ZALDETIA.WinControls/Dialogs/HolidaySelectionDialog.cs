// Written from its caller, SetupDaysForm: picks a preset holiday's month, day and
// description; the caller saves SelectedDay.
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class HolidaySelectionDialog : CalendarEditDialog
	{
		private DateTimePicker dtpDate;
		private TextBox txtDescription;
		public CalendarDay SelectedDay;

		public HolidaySelectionDialog() : base("Holiday") { }

		/// <summary>A null day starts a new holiday.</summary>
		public void Initialize(ICalendarDataAccess da, CalendarDay day)
		{
			if (day == null)
			{
				day = new CalendarDay();
				day.Type = CalendarDayType.Holiday;
				day.Month = 1;
				day.Day = 1;
			}
			SelectedDay = day;
			dtpDate = AddField("Date", new DateTimePicker());
			dtpDate.Format = DateTimePickerFormat.Custom;
			dtpDate.CustomFormat = "MMMM d";
			// A leap year, so that February 29 can be picked.
			dtpDate.Value = new System.DateTime(2000, day.Month, day.Day);
			txtDescription = AddText("Description", day.Description);
		}

		protected override bool Apply()
		{
			SelectedDay.Month = dtpDate.Value.Month;
			SelectedDay.Day = dtpDate.Value.Day;
			SelectedDay.Description = txtDescription.Text;
			return true;
		}
	}
}
