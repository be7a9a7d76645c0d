using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Drawing;
using Xunit;
using ZALDETIA.View;
using ZALDETIA.WinControls;
using ZALDETIA.WinControls.Component;

namespace ZALDETIA.SchedulerNET.Modeling.Tests
{
	using Shift = ZALDETIA.WinControls.Component.Shift;

	// The modeling calendar on the scheduler rows handed in: each call's stored procedure answers
	// from a table, and weekdays are the work days.
	class ModelRows : ModelDataAccess
	{
		/// <summary>
		/// Keyed by stored-procedure name; a procedure with no entry is answered with an empty
		/// DataTable rather than an error.
		/// </summary>
		public Dictionary<string, DataTable> Tables = new Dictionary<string, DataTable>();
		/// <summary>
		/// Each entry is the procedure name followed by its parameters in call order, so c[0] is
		/// the name and c[1] onward are the parameters.
		/// </summary>
		public List<object[]> Calls = new List<object[]>();

		/// <summary>
		/// Columns are added without a type, so they are string columns and every cell holds the
		/// string form of the value given.
		/// </summary>
		public static DataTable Table(string columns, params object[][] rows)
		{
			DataTable table = new DataTable();
			foreach (string column in columns.Split(','))
				table.Columns.Add(column);
			foreach (object[] row in rows)
				table.Rows.Add(row);
			return table;
		}

		protected override DataTable Query(string procedure, params object[] parameters)
		{
			Calls.Add(new object[] { procedure }.Concat(parameters).ToArray());
			return Tables.TryGetValue(procedure, out DataTable table) ? table : new DataTable();
		}

		protected override object Scalar(string procedure, params object[] parameters)
		{
			// Ignores the procedure name and reads the second parameter as a date: Saturday or
			// Sunday gives 0, any other day 1. A call whose second parameter is not a DateTime
			// throws InvalidCastException.
			DayOfWeek day = ((DateTime)parameters[1]).DayOfWeek;
			return day == DayOfWeek.Saturday || day == DayOfWeek.Sunday ? 0 : 1;
		}
	}

	public class ModelCalenderTests
	{
		static MyMonthCalendar Month(ModelCalenderControl control)
		{
			// Reads the private myMonthCalendar1 field by reflection; if the field is renamed,
			// GetField returns null and the test fails with NullReferenceException.
			return (MyMonthCalendar)typeof(ModelCalenderControl).GetField("myMonthCalendar1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(control);
		}

		[Fact]
		public void ASchedulesStartIsWorkedBackOverWorkDaysAndMarkedInItsDaysFirstShift()
		{
			ModelRows rows = new ModelRows();
			rows.Tables["GetMasterScheduleForAssemblies"] = ModelRows.Table("ScheduleID,Name,LeadTime", new object[] { 3, "Doors", 3 });
			rows.Tables["GetShiftsForDay"] = ModelRows.Table("ShiftID,ShiftInstanceID,Name,Duration", new object[] { 1, 11, "Day", 8 }, new object[] { 2, 12, "Night", 8 });
			using (ModelCalenderControl control = new ModelCalenderControl())
			{
				// Wednesday March 10, 2004 less three work days is Friday March 5.
				control.Initialize(null, rows, new DateTime(2004, 3, 10), new List<IViewTag> { new ViewTag { SequenceID = 7 } });

				Assert.Contains(rows.Calls, c => c[0].Equals("GetMasterScheduleForAssemblies") && c[2].Equals("7"));
				// The eighth parameter is the start date. From 10 March, stepping back over Tue 9,
				// Mon 8, then skipping Sun 7 and Sat 6, reaches Fri 5.
				Assert.Contains(rows.Calls, c => c[0].Equals("GetSelectedWorkCentersForSchedule") && c[1].Equals("@MasterScheduleID") && c[2].Equals(3) && c[8].Equals(new DateTime(2004, 3, 5)));
				// March 2004 starts on a Monday, so cell i is March i.
				MyMonthCalendar month = Month(control);
				Shift[] start = month.Days[5].Shifts.Cast<Shift>().ToArray();
				Assert.Equal(new[] { "Day", "Night" }, start.Select(s => s.Name));
				Assert.Equal(new[] { 11, 12 }, start.Select(s => s.ShiftInstanceID));
				// Only the first shift of the start day carries an icon; the second shift has
				// none.
				Assert.NotNull(start[0].ShiftIcon);
				Assert.Null(start[1].ShiftIcon);
				Assert.Equal(new[] { Color.LightBlue, Color.LightGreen }, start.Select(s => s.ShiftColor));
				// Monday 8 March is inside the work-day span but is not the start day, so none of
				// its shifts get an icon.
				Assert.All(month.Days[8].Shifts.Cast<Shift>(), s => Assert.Null(s.ShiftIcon));
			}
		}

		[Fact]
		public void WithNoServerTheCalendarFailsWithTheConnectionsError()
		{
			ModelDataAccess data = new ModelDataAccess();
			// The five-second connect timeout keeps the expected connection failure short.
			data.Initialize("", "", "", Guid.Empty, null, null, "Data Source=localhost;Initial Catalog=Scheduler;User ID=scheduler;Password=none;Connect Timeout=5");
			using (ModelCalenderControl control = new ModelCalenderControl())
			{
				Assert.Throws<SqlException>(() => control.Initialize(null, data, new DateTime(2004, 3, 10), new List<IViewTag> { new ViewTag { SequenceID = 7 } }));
			}
		}
	}
}
