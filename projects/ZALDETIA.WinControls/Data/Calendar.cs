/*
 * Declares the calendar enums and the data-access contract that callers use for every calendar
 * lookup and save: companies, branches and departments; preset holidays, days of week and floating
 * holidays; work calendar days per branch; and shift definitions with their per-day instances. All
 * members are abstract here, so their storage and matching rules belong to whichever class
 * implements ICalendarDataAccess.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Design;

using ZALDETIA.WinControls.Data;
using ZALDETIA.WinControls.Utils;
using ZALDETIA.WinControls.Component;

namespace ZALDETIA.WinControls.Data 
{
    public enum IconTypes : int { Holiday = 0, Notes, HasShift }
    /// <summary>
    /// None is 0 for no owner; the other values step from Company 1 through Branch 2 to Department
    /// 3, the same chain the parent lookups below walk.
    /// </summary>
    public enum AccessLevel { None=0, Company=1, Branch=2, Department=3 } 
    /// <summary>
    /// Day starts at 1, so a zero value matches no named member.
    /// </summary>
    public enum ViewStatus { Day=1, Week, Month }
    public enum CalendarDayType : int { WorkDay = 0, Weekend, Holiday, FloatingHoliday }
    /// <summary>
    /// Delete is -1, None 0, Insert 1, Update 2; the single shift instance save and delete methods
    /// return one of these.
    /// </summary>
    public enum DBUpdateType : int { Delete=-1, None=0, Insert=1, Update=2 }
    /// <summary>
    /// First to Fourth are 0 to 3 and Last is 4; GetPresetFloatingHoliday pairs one with a month
    /// and day of week.
    /// </summary>
    public enum FloatingOfMonth : int { First = 0, Second, Third, Fourth, Last }
    
    public interface ICalendarDataAccess
    {


        #region "Company"
        CompanyCollection GetAllCompanies();

        Company GetCompany(string companyID);
        /// <summary>
        /// Overloads taking a child entity return its parent, letting callers go from department to
        /// branch to company.
        /// </summary>
        Company GetCompany(Branch branch);

        void SaveCompany(Company company);
        #endregion


        #region "Branch"
        BranchCollection GetBranchesForCompany(string companyID);
        Branch GetBranch(string branchID);
        Branch GetBranch(Department department);

        void SaveBranch(Branch branch);
        #endregion


        #region "Department"
        DepartmentCollection GetDepartmentsForBranch(string branchID);

        Department GetDepartment(string departmentID);

        void SaveDepartment(Department dept);
        #endregion


        #region "Preset Data"
        CalendarDayCollection GetAllPresetHolidays();
        CalendarDay GetPresetHoliday(string holidayID);

        void SavePresetHoliday(CalendarDay holiday);
        void DeletePresetHoliday(CalendarDay holiday);


        CalendarDayCollection GetPresetDayOfWeeks();
        CalendarDayCollection GetPresetWeekdays();
        CalendarDayCollection GetPresetWeekends();
        CalendarDay GetPresetDayOfWeek(string dowID);
        /// <summary>
        /// Looks up by stored ID string or by an int day of week, whose numbering the
        /// implementation decides.
        /// </summary>
        CalendarDay GetPresetDayOfWeek(int dayOfWeek);

        void SavePresetDayOfWeeks(CalendarDayCollection days);

        void SavePresetDayOfWeek(CalendarDay day);

        void CreatePresetDayOfWeeks();

        FloatingHolidayCollection GetPresetFloatingHolidays();
        FloatingHoliday GetPresetFloatingHoliday(string doubleingHolidayID);
        FloatingHoliday GetPresetFloatingHoliday(int month, int dayOfWeek, FloatingOfMonth week);

        void SavePresetFloatingholidays(FloatingHolidayCollection days);

        void SavePresetFloatingHoliday(FloatingHoliday day);

        void DeletePresetFloatingHoliday(FloatingHoliday day);

        /// <summary>
        /// level tells which kind of entity applyToID names; the result is an int.
        /// </summary>
        int ApplyDaysToCalendar(CalendarDayCollection days, string applyToID, AccessLevel level);
        #endregion


        #region "Work Calendar methods"

        CalendarDayCollection GetWorkCalendarDays(string branchID, DateTime startDate, DateTime endDate);

        CalendarDay GetWorkCalendarDay(string dayID);
        CalendarDay GetWorkCalendarDay(string branchID, DateTime date);
        /// <summary>
        /// includeShift chooses whether shift instances are loaded with the day; overloads without
        /// it leave that to the implementation.
        /// </summary>
        CalendarDay GetWorkCalendarDay(string branchID, DateTime date, bool includeShift);
        CalendarDay GetWorkCalendarDay(string branchID, int year, int month, int day);
        CalendarDay GetWorkCalendarDay(string branchID, int year, int month, int day, bool includeShift);

        int SaveWorkCalendarDays(CalendarDayCollection days);

        int SaveWorkCalendarDay(CalendarDay day);
        #endregion


        #region "Shift methods"
        ShiftCollection GetCompanyShifts(Company company);
        ShiftCollection GetBranchShifts(Branch branch);
        ShiftCollection GetDepartmentShifts(Department department);
        /// <summary>
        /// ownerID is read as a company, branch or department ID according to type, covering the
        /// cases of the three typed getters.
        /// </summary>
        ShiftCollection GetShifts(string ownerID, AccessLevel type);

        void SaveShifts(ShiftCollection shifts);
        void SaveShift(Shift shift);
        void DeleteShift(Shift shift);

        /// <summary>
        /// Instances are shifts placed on one calendar day, found by dayID; a dayID and
        /// ownerShiftID pair selects one definition's instance.
        /// </summary>
        ShiftCollection GetShiftInstances(string dayID);
        ShiftCollection GetShiftInstancesForBranch(Branch branch, DateTime start, DateTime end);

        Shift GetShiftInstance(string SIID);
        Shift GetShiftInstance(string dayID, string ownerShiftID);

        /// <summary>
        /// updates and inserts are passed by ref so counts of each can come back alongside the int
        /// result.
        /// </summary>
        int SaveShiftInstancesForBranch(Branch branch, DateTime start, DateTime end, ShiftCollection shifts, ref int updates, ref int inserts);
        int SaveShiftInstances(ShiftCollection shifts, ref int updates, ref int inserts);

        DBUpdateType SaveShiftInstance(Shift shift);
        DBUpdateType SaveShiftInstance2(Shift shift);
        DBUpdateType DeleteShiftInstance(Shift shift);

        bool IsShiftOverlapping(Shift shift1, Shift shift2);

        #endregion
    }
}
