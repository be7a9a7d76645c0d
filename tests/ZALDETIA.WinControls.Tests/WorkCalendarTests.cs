/*
 * Exercises the work calendar forms against a CalendarData instance. Private controls are reached
 * and private click handlers invoked by reflection, and the tests then read what CalendarData
 * recorded and what the controls show. They cover applying one shift over five days, marking a
 * month day as a holiday, and applying preset holidays across two years after one is deleted. A
 * last test builds the month control on WorkDayCalendarDataAccess with no server answering.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls.Tests
{
	// ZALDETIA.WinControls' work calendar screens on a work calendar handed in.
	public class WorkCalendarTests
	{
		const BindingFlags Private = BindingFlags.Instance | BindingFlags.NonPublic;

		static T Field<T>(object owner, string name)
		{
			// Looks the field up on the run-time type of owner, so it must be declared on that
			// type and not only on a base class. A wrong name gives a null FieldInfo and a
			// NullReferenceException.
			return (T)owner.GetType().GetField(name, Private).GetValue(owner);
		}

		static ImageList Icons()
		{
			// Three blank 16×16 images serve as the month control's icon list.
			ImageList icons = new ImageList();
			for (int i = 0; i < 3; i++)
				icons.Images.Add(new Bitmap(16, 16));
			return icons;
		}

		[Fact]
		public void ApplyingAShiftSavesItsInstancesOnTheChosenDays()
		{
			CalendarData data = new CalendarData();
			// Starts at 7:05, which the list must show as "7:05" with no leading zero on the hour.
			data.BranchShifts.Add(new Shift { ID = "s1", Description = "Day", StartHour = 7, StartMinute = 5, Duration = 8 });
			data.BranchShifts.Add(new Shift { ID = "s2", Description = "Night", StartHour = 19, Duration = 8 });
			Branch branch = new Branch { ID = "b1", Name = "North" };
			using (ApplyShiftForm form = new ApplyShiftForm())
			{
				form.Initialize(data, branch);
				ListView shifts = Field<ListView>(form, "lvShifts");
				Assert.Equal("7:05", shifts.Items[0].SubItems[1].Text);
				// Only the first shift is checked, so only s1 is applied.
				shifts.Items[0].Checked = true;
				Field<RadioButton>(form, "rbBranch").Checked = true;
				Field<DateTimePicker>(form, "dtpStartRange").Value = new DateTime(2004, 3, 1);
				Field<DateTimePicker>(form, "dtpEndRange").Value = new DateTime(2004, 3, 5);

				// MessageBoxCloser.Run runs the handler, and the text it returns is the message
				// the next assert checks.
				string message = MessageBoxCloser.Run(() => typeof(ApplyShiftForm).GetMethod("btnApply_Click", Private).Invoke(form, new object[] { null, EventArgs.Empty }));

				// One shift over 1 to 5 March, five days, gives CalendarData's 1 × 5 = 5 inserts,
				// and updates stay 0.
				Assert.Equal("5 record(s) inserted and 0 record(s) updated.", message);
				Assert.Same(branch, data.Applied.Item1);
				Assert.Equal(new DateTime(2004, 3, 1), data.Applied.Item2.Date);
				Assert.Equal(new DateTime(2004, 3, 5), data.Applied.Item3.Date);
				Shift applied = Assert.Single(data.Applied.Item4.Cast<Shift>());
				Assert.Equal("s1", applied.OwnerShiftID);
				// The applied copy refers back to branch shift s1 through OwnerShiftID and has an
				// empty Guid as its own ID.
				Assert.Equal(Guid.Empty.ToString(), applied.ID);
			}
		}

		[Fact]
		public void AHolidayMarkedOnTheMonthIsSavedAndShown()
		{
			CalendarData data = new CalendarData();
			data.Days[new DateTime(2004, 3, 17)] = new CalendarDay { Year = 2004, Month = 3, Day = 17, Type = CalendarDayType.Holiday, Description = "Plant closed" };
			using (MonthCalendarControl control = new MonthCalendarControl())
			{
				control.Initialize(data);
				control.SetIconImages(Icons());
				control.SetCurrentDate(new DateTime(2004, 3, 4));
				control.SetCurrentBranch(new Branch { ID = "b1" });
				MyMonthCalendar month = Field<MyMonthCalendar>(control, "myMonthCalendar1");

				// March 2004 starts on a Monday, so cell i is March i.
				Assert.Equal(CalendarDayType.Holiday, month.Days[17].CellType);
				Assert.True(month.Days[17].Images.ContainsKey(IconTypes.Holiday.ToString()));
				Assert.Equal("Plant closed", month.Days[17].Text);
				// Days[6] is Saturday 6 March and Days[10] is Wednesday 10 March. Neither date is
				// in data.Days, so both take their type from the day of the week.
				Assert.Equal(CalendarDayType.Weekend, month.Days[6].CellType);
				Assert.Equal(CalendarDayType.WorkDay, month.Days[10].CellType);

				// The press on Days[10] makes 10 March the day that the Set as Holiday menu item
				// then acts on.
				CalendarTests.Raise(month.Days[10], "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0));
				Field<MenuItem>(control, "menuSetAsHoliday").PerformClick();

				// Exactly one day reaches SaveWorkCalendarDay, and it carries the branch set on
				// the control.
				CalendarDay saved = Assert.Single(data.Saved);
				Assert.Equal(new[] { 2004, 3, 10 }, new[] { saved.Year, saved.Month, saved.Day });
				Assert.Equal("b1", saved.BranchID);
				Assert.Equal(CalendarDayType.Holiday, saved.Type);
				Assert.Equal(CalendarDayType.Holiday, month.Days[10].CellType);
				Assert.True(month.Days[10].Images.ContainsKey(IconTypes.Holiday.ToString()));
			}
		}

		[Fact]
		public void ApplyingDaysSkipsTheLeapDayInOtherYearsAndADeletedHoliday()
		{
			CalendarData data = new CalendarData();
			// Within 2004 to 2005, 29 February exists only in 2004.
			data.Holidays.Add(new CalendarDay { Month = 2, Day = 29, Description = "Leap" });
			data.Holidays.Add(new CalendarDay { Month = 12, Day = 25, Description = "Closed" });
			using (SetupDaysForm form = new SetupDaysForm())
			{
				form.Initialize(data);
				ListView holidays = Field<ListView>(form, "lvHolidays");
				// Reading Handle creates the list view's window handle before an item is selected.
				Assert.NotEqual(IntPtr.Zero, holidays.Handle);   // Mono selects list items only once the handle exists
				holidays.Items.Cast<ListViewItem>().Single(i => i.SubItems[2].Text == "Closed").Selected = true;
				typeof(SetupDaysForm).GetMethod("btnDeleteHoliday_Click", Private).Invoke(form, new object[] { null, EventArgs.Empty });
				Field<DateTimePicker>(form, "dtpStartRange").Value = new DateTime(2004, 1, 1);
				Field<DateTimePicker>(form, "dtpEndRange").Value = new DateTime(2005, 12, 31);

				typeof(SetupDaysForm).GetMethod("btnApply_Click", Private).Invoke(form, new object[] { null, EventArgs.Empty });

				// The leap-day holiday is applied for 2004 only, and the deleted 25 December
				// holiday appears in neither year.
				CalendarDay leap = Assert.Single(form.Holidays.Cast<CalendarDay>());
				Assert.Equal(new[] { 2004, 2, 29 }, new[] { leap.Year, leap.Month, leap.Day });
			}
		}

		[Fact]
		public void WithNoServerTheMonthFailsWithTheConnectionsError()
		{
			// Points at localhost with a five-second timeout. The SqlException from the failed
			// connection must come out of one of the three calls below.
			WorkDayCalendarDataAccess data = new WorkDayCalendarDataAccess("Data Source=localhost;Initial Catalog=WorkCalendar;User ID=calendar;Password=none;Connect Timeout=5", false);
			using (MonthCalendarControl control = new MonthCalendarControl())
			{
				Assert.Throws<SqlException>(() =>
				{
					control.Initialize(data);
					control.SetIconImages(Icons());
					control.SetCurrentBranch(new Branch { ID = "b1" });
				});
			}
		}
	}
}
