/*
 * Drives the month, day and week calendar controls without user input by calling Control's
 * protected handlers through reflection. The tests then check the month grid's dates and locked
 * cells and the colours taken from a shared CellFormat. They also check which shift or date range
 * a press selects, which hours count as work hours, and the shift overlap rule of
 * WorkDayCalendarDataAccess.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.WinControls;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls.Tests
{
	public class CalendarTests
	{
		// The cells raise their mouse and key events from Control's protected handlers.
		internal static void Raise(Control c, string handler, EventArgs e)
		{
			// Matches the handler by name and by the run-time type of e, so a MouseEventArgs
			// reaches OnMouseDown(MouseEventArgs). A name with no such overload makes GetMethod
			// return null, and the Invoke call then throws NullReferenceException.
			typeof(Control).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null)
				.Invoke(c, new object[] { e });
		}

		static MouseEventArgs Press(int y)
		{
			// A single left press at x 5 and the given y inside the cell, with no wheel delta.
			return new MouseEventArgs(MouseButtons.Left, 1, 5, y, 0);
		}

		[Fact]
		public void MonthGridStartsOnSundayAndLocksOtherMonthsDays()
		{
			MyMonthCalendar cal = new MyMonthCalendar();
			cal.CurrentMonth = new DateTime(2004, 3, 4);

			// 4 March 2004 puts the grid on March. Since 1 March is a Monday, cell 0 is the Sunday
			// before, 29 February of the leap year, and cell i holds March i up to cell 31.
			Assert.Equal(new DateTime(2004, 2, 29), cal.Days[0].CellDate);
			Assert.True(cal.Days[0].Locked);
			Assert.Equal(new DateTime(2004, 3, 1), cal.Days[1].CellDate);
			Assert.Equal(new DateTime(2004, 3, 31), cal.Days[31].CellDate);
			Assert.False(cal.Days[31].Locked);
			Assert.Equal(new DateTime(2004, 4, 1), cal.Days[32].CellDate);
			Assert.True(cal.Days[32].Locked);
		}

		[Fact]
		public void CalendarStyleColoursTheDays()
		{
			MyMonthCalendar cal = new MyMonthCalendar();
			CellFormat style = new CellFormat();
			style.HolidayBackColor = Color.Orange;
			cal.CalendarStyle = style;
			bool changed = false;
			cal.CellFormatChanged += (sender, e) => changed = true;

			// Setting the cell type takes its colour from the style already assigned. Changing the
			// style afterwards must raise CellFormatChanged on the calendar.
			cal.Days[3].CellType = CalendarDayType.Holiday;
			Assert.Equal(Color.Orange, cal.Days[3].BackColor);
			style.HolidayForeColor = Color.Navy;
			Assert.True(changed);
		}

		[Fact]
		public void ClickOnAShiftBandReportsThatShift()
		{
			MyMonthCalendar cal = new MyMonthCalendar();
			Cell cell = cal.Days[10];
			cell.Shifts = new ShiftCollection();
			foreach (string name in new[] { "Early", "Day", "Night" })
			{
				Shift shift = new Shift();
				shift.Name = name;
				cell.Shifts.Add(shift);
			}
			cell.Bounds = new Rectangle(0, 0, 100, 74);   // 14 header + three 20-pixel bands
			Shift clicked = null;
			cal.DateShiftClicked += (sender, shift, e) => clicked = shift;

			// y 40 lies in the second band, which runs from 34 to 54 below the 14-pixel header,
			// hence Day.
			Raise(cell, "OnMouseDown", Press(40));
			Raise(cell, "OnClick", EventArgs.Empty);
			Assert.Equal("Day", clicked.Description);

			clicked = null;
			Raise(cell, "OnMouseDown", Press(10));   // on the header: no shift
			Raise(cell, "OnClick", EventArgs.Empty);
			Assert.Null(clicked);

			// A 16-pixel cell leaves 2 pixels under the header for three bands. The press runs on
			// a task and must finish within five seconds.
			cell.Bounds = new Rectangle(0, 0, 100, 16);   // bands of no height: the press must not hang
			Assert.True(System.Threading.Tasks.Task.Run(() => Raise(cell, "OnMouseDown", Press(15))).Wait(5000));
		}

		[Fact]
		public void ShiftClickSelectsTheRangeFromTheAnchor()
		{
			MyMonthCalendar cal = new MyMonthCalendar();
			cal.CurrentMonth = new DateTime(2004, 3, 4);
			DateTime[] selected = null;
			cal.AfterDateSelected += (sender, e) => selected = (DateTime[])sender;

			// Days[9], 9 March, is the anchor. Holding Shift and pressing 5 March selects 5 to 9
			// March in ascending order, and the handler receives that array as the sender.
			Raise(cal.Days[9], "OnMouseDown", Press(5));
			Raise(cal.Days[9], "OnKeyDown", new KeyEventArgs(Keys.ShiftKey | Keys.Shift));
			Raise(cal.Days[5], "OnMouseDown", Press(5));

			Assert.Equal(Enumerable.Range(5, 5).Select(d => new DateTime(2004, 3, d)), selected);
		}

		[Fact]
		public void DayCalendarMarksTheDefaultWorkingHours()
		{
			MyDayCalendar day = new MyDayCalendar();
			day.Initialize(null);

			int[] working = day.Hours.Cast<HourItem>().Where(h => h.IsWorkHours).Select(h => h.Hour).ToArray();
			// With no data given, hours 8 to 16 count as work hours, except hour 12.
			Assert.Equal(new[] { 8, 9, 10, 11, 13, 14, 15, 16 }, working);
		}

		[Fact]
		public void WeekCalendarFindsTheDayAndHourUnderThePointer()
		{
			MyWeekCalendar week = new MyWeekCalendar();
			week.Initialize(null);
			// 50 pixels of time labels and a 25-pixel header, then five 40-pixel day columns of 24
			// ten-pixel rows, plus one pixel.
			week.Size = new Size(50 + 5 * 40, 25 + 24 * 10 + 1);   // time labels, header, five days of 24 ten-pixel hours

			// x 135 falls in day column 2 (130 to 170) and y 110 in row 8 (105 to 115); that row's
			// Hour is 9, one above its index. x 20 lies in the time labels, so it finds no hour.
			HourItem hour = week.GetHourAt(50 + 2 * 40 + 5, 25 + 8 * 10 + 5);
			Assert.Same(((DayItem)week.Days[2]).Hours[8], hour);
			Assert.Equal(9, hour.Hour);
			Assert.Null(week.GetHourAt(20, 100));
		}

		[Fact]
		public void WeekCalendarShadesAWorkTimeStartingAtMidnight()
		{
			MyWeekCalendar week = new MyWeekCalendar();
			week.Initialize(null);
			DayItem monday = (DayItem)week.Days[0];
			WorkTime night = new WorkTime();
			// A work time from midnight to 4:00 must mark the items whose Hour is 1, 2 and 3,
			// including the start at midnight.
			night.StartTime = new DateTime(2004, 3, 1, 0, 0, 0);
			night.EndTime = new DateTime(2004, 3, 1, 4, 0, 0);
			monday.WorkTimes.Add(night);

			week.InvalidateWorkTimeOfWeek();
			Assert.Equal(new[] { 1, 2, 3 }, monday.Hours.Cast<HourItem>().Where(h => h.IsWorkHours).Select(h => h.Hour));
		}

		[Fact]
		public void ShiftsOverlapOnlyWhenOneEndsAfterTheOtherStarts()
		{
			// An empty connection string is enough, because the overlap check is expected to use
			// only the two shifts.
			WorkDayCalendarDataAccess da = new WorkDayCalendarDataAccess("", false);
			Shift day = new Shift();
			day.StartHour = 8;
			// The day shift ends at 16:30. A late start at 16:15 overlaps it, while one at exactly
			// 16:30 only touches it and does not overlap.
			day.Duration = 8.5;          // until 16:30
			Shift late = new Shift();
			late.StartHour = 16;
			late.StartMinute = 15;
			late.Duration = 8;

			Assert.True(da.IsShiftOverlapping(day, late));
			late.StartMinute = 30;
			Assert.False(da.IsShiftOverlapping(day, late));
		}
	}
}
