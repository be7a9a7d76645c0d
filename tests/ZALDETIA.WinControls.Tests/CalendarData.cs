// A work calendar handed in to the calendar screens in place of the SQL Server one: the branch's
// shifts and stored days, and what the screens save.
using System;
using System.Collections.Generic;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls.Tests
{
	/// <summary>
	/// Implements ICalendarDataAccess for the work calendar tests. The members the screens call
	/// return fixed values or the public fields below, or record into those fields. Every other
	/// member throws NotSupportedException, so a screen that reaches one fails the test at once.
	/// </summary>
	class CalendarData : ICalendarDataAccess
	{
		/// <summary>
		/// GetCompany(Branch) returns this for any branch.
		/// </summary>
		public Company Company = new Company { Name = "Plant" };
		/// <summary>
		/// GetBranchShifts returns this same object for any branch, so tests add shifts here before
		/// a form is initialized.
		/// </summary>
		public ShiftCollection BranchShifts = new ShiftCollection();
		/// <summary>
		/// Stored days keyed by date. GetWorkCalendarDay looks a date up with TryGetValue, so the
		/// key must equal the requested DateTime exactly, time of day included, and a missing date
		/// yields null.
		/// </summary>
		public Dictionary<DateTime, CalendarDay> Days = new Dictionary<DateTime, CalendarDay>();
		/// <summary>
		/// The preset holidays: GetAllPresetHolidays hands out a copy of this list, and
		/// DeletePresetHoliday removes from it.
		/// </summary>
		public CalendarDayCollection Holidays = new CalendarDayCollection();
		/// <summary>
		/// Each day passed to SaveWorkCalendarDay, in call order.
		/// </summary>
		public List<CalendarDay> Saved = new List<CalendarDay>();
		/// <summary>
		/// The arguments of the last SaveShiftInstancesForBranch call, or null if none was made.
		/// </summary>
		public Tuple<Branch, DateTime, DateTime, ShiftCollection> Applied;

		public CompanyCollection GetAllCompanies() => throw new NotSupportedException();
		public Company GetCompany(string companyID) => throw new NotSupportedException();
		public Company GetCompany(Branch branch) => Company;
		public void SaveCompany(Company company) => throw new NotSupportedException();
		public BranchCollection GetBranchesForCompany(string companyID) => throw new NotSupportedException();
		public Branch GetBranch(string branchID) => throw new NotSupportedException();
		public Branch GetBranch(Department department) => throw new NotSupportedException();
		public void SaveBranch(Branch branch) => throw new NotSupportedException();
		public DepartmentCollection GetDepartmentsForBranch(string branchID) => throw new NotSupportedException();
		public Department GetDepartment(string departmentID) => throw new NotSupportedException();
		public void SaveDepartment(Department dept) => throw new NotSupportedException();
		/// <summary>
		/// Copies the holidays into a new collection, so adding to or removing from the result
		/// leaves Holidays unchanged; the day objects themselves are shared.
		/// </summary>
		public CalendarDayCollection GetAllPresetHolidays() { CalendarDayCollection read = new CalendarDayCollection(); read.AddRange(Holidays); return read; }
		public CalendarDay GetPresetHoliday(string holidayID) => throw new NotSupportedException();
		public void SavePresetHoliday(CalendarDay holiday) => throw new NotSupportedException();
		/// <summary>
		/// Removes the day from Holidays, so the next GetAllPresetHolidays no longer returns it.
		/// </summary>
		public void DeletePresetHoliday(CalendarDay holiday) => Holidays.Remove(holiday);
		public CalendarDayCollection GetPresetDayOfWeeks() => throw new NotSupportedException();
		/// <summary>
		/// No preset weekdays or weekends: both of these give a new, empty collection on each call.
		/// </summary>
		public CalendarDayCollection GetPresetWeekdays() => new CalendarDayCollection();
		public CalendarDayCollection GetPresetWeekends() => new CalendarDayCollection();
		public CalendarDay GetPresetDayOfWeek(string dowID) => throw new NotSupportedException();
		/// <summary>
		/// No day of the week has a preset, whatever the number.
		/// </summary>
		public CalendarDay GetPresetDayOfWeek(int dayOfWeek) => null;
		public void SavePresetDayOfWeeks(CalendarDayCollection days) => throw new NotSupportedException();
		public void SavePresetDayOfWeek(CalendarDay day) => throw new NotSupportedException();
		public void CreatePresetDayOfWeeks() => throw new NotSupportedException();
		/// <summary>
		/// Returns null rather than an empty collection.
		/// </summary>
		public FloatingHolidayCollection GetPresetFloatingHolidays() => null;
		public FloatingHoliday GetPresetFloatingHoliday(string doubleingHolidayID) => throw new NotSupportedException();
		public FloatingHoliday GetPresetFloatingHoliday(int month, int dayOfWeek, FloatingOfMonth week) => throw new NotSupportedException();
		public void SavePresetFloatingholidays(FloatingHolidayCollection days) => throw new NotSupportedException();
		public void SavePresetFloatingHoliday(FloatingHoliday day) => throw new NotSupportedException();
		public void DeletePresetFloatingHoliday(FloatingHoliday day) => throw new NotSupportedException();
		public int ApplyDaysToCalendar(CalendarDayCollection days, string applyToID, AccessLevel level) => throw new NotSupportedException();
		public CalendarDayCollection GetWorkCalendarDays(string branchID, DateTime startDate, DateTime endDate) => throw new NotSupportedException();
		public CalendarDay GetWorkCalendarDay(string dayID) => throw new NotSupportedException();
		public CalendarDay GetWorkCalendarDay(string branchID, DateTime date) => throw new NotSupportedException();
		/// <summary>
		/// This is the only GetWorkCalendarDay overload that answers. It ignores branchID and
		/// includeShift, so every branch sees the same Days.
		/// </summary>
		public CalendarDay GetWorkCalendarDay(string branchID, DateTime date, bool includeShift) => Days.TryGetValue(date, out CalendarDay day) ? day : null;
		public CalendarDay GetWorkCalendarDay(string branchID, int year, int month, int day) => throw new NotSupportedException();
		public CalendarDay GetWorkCalendarDay(string branchID, int year, int month, int day, bool includeShift) => throw new NotSupportedException();
		public int SaveWorkCalendarDays(CalendarDayCollection days) => throw new NotSupportedException();
		/// <summary>
		/// Records the day and reports one row written, without checking whether that day was
		/// already saved.
		/// </summary>
		public int SaveWorkCalendarDay(CalendarDay day) { Saved.Add(day); return 1; }
		public ShiftCollection GetCompanyShifts(Company company) => throw new NotSupportedException();
		/// <summary>
		/// Ignores the branch and returns the same BranchShifts collection each time.
		/// </summary>
		public ShiftCollection GetBranchShifts(Branch branch) => BranchShifts;
		public ShiftCollection GetDepartmentShifts(Department department) => throw new NotSupportedException();
		public ShiftCollection GetShifts(string ownerID, AccessLevel type) => throw new NotSupportedException();
		public void SaveShifts(ShiftCollection shifts) => throw new NotSupportedException();
		public void SaveShift(Shift shift) => throw new NotSupportedException();
		public void DeleteShift(Shift shift) => throw new NotSupportedException();
		public ShiftCollection GetShiftInstances(string dayID) => throw new NotSupportedException();
		public ShiftCollection GetShiftInstancesForBranch(Branch branch, DateTime start, DateTime end) => throw new NotSupportedException();
		public Shift GetShiftInstance(string SIID) => throw new NotSupportedException();
		public Shift GetShiftInstance(string dayID, string ownerShiftID) => throw new NotSupportedException();
		/// <summary>
		/// Records its arguments and reports one insert per shift per day, counting both ends of
		/// the range. The updates argument is left as passed in.
		/// </summary>
		public int SaveShiftInstancesForBranch(Branch branch, DateTime start, DateTime end, ShiftCollection shifts, ref int updates, ref int inserts)
		{
			Applied = Tuple.Create(branch, start, end, shifts);
			// Example: two shifts from 1 to 5 March give 2 × (4 + 1) = 10 inserts. TimeSpan.Days
			// drops any part of a day, so an end earlier in its day than the start counts one day
			// fewer.
			inserts = shifts.Count * ((end - start).Days + 1);
			return inserts;
		}
		public int SaveShiftInstances(ShiftCollection shifts, ref int updates, ref int inserts) => throw new NotSupportedException();
		public DBUpdateType SaveShiftInstance(Shift shift) => throw new NotSupportedException();
		public DBUpdateType SaveShiftInstance2(Shift shift) => throw new NotSupportedException();
		public DBUpdateType DeleteShiftInstance(Shift shift) => throw new NotSupportedException();
		public bool IsShiftOverlapping(Shift shift1, Shift shift2) => throw new NotSupportedException();
	}
}
