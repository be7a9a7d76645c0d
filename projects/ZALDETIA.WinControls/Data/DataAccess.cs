/*
 * Stores and reads a scheduling calendar (work days, holidays, floating holidays, shifts for
 * branches, companies and departments, and resource appointments) in SQL Server through SqlClient,
 * with the SQL for each operation fetched by key from an embedded resource file. Write methods
 * parse string IDs into typed SqlParameters and pass them, with the looked-up text, to
 * ExecuteNonQuery, which opens a new connection for that one command and returns its row count.
 * Reads go through ExecuteDataSet or open their own SqlDataReader. AddDay is the hub of the
 * calendar: it asks ExistsDay and then updates or inserts, and the holiday and weekly helpers
 * generate dates and push each one through AddDay.
 */
using System;
using System.Data.SqlClient;
using System.Resources;
using System.Data;
using System.Reflection;

namespace ZALDETIA.WinControls.Data
{
  /// <summary>
  /// Summary description for DataAccess.
  /// </summary>
  public class DataAccess : IDisposable
  {
    /// <summary>
    /// Maps query keys to SQL text. LoadConfiguration builds it in the constructor and every data
    /// method reads its command text through GetQueryStatement, so it must be set before any of
    /// them runs.
    /// </summary>
    ResourceManager rmQuery = null;
    private string m_sConnectionString = "";
    private ZALDETIA.SchedulerNET.SchedulerConfiguration m_oSchedulerConfig;

    /// <summary>
    /// Read afresh by every data method, since each one opens a new SqlConnection from the current
    /// value. A change here takes effect on the next operation without rebuilding the object.
    /// </summary>
    public string ConnectionString
    {
      get { return m_sConnectionString; }
      set { m_sConnectionString = value; }
    }

    /// <summary>
    /// LoadConfiguration does not read the connection string, so assigning it afterwards does not
    /// affect query loading.
    /// </summary>
    public DataAccess( string connectionString, 
                        ZALDETIA.SchedulerNET.SchedulerConfiguration oConfig )
    {
      m_oSchedulerConfig = oConfig;
      LoadConfiguration();
      m_sConnectionString = connectionString;
    }
    /// <summary>
    /// Releases only the ResourceManager's cached resource sets. There is no connection to close,
    /// because every method opens and disposes its own inside a using block.
    /// </summary>
    public void Dispose()
    {
      if ( rmQuery != null ) { rmQuery.ReleaseAllResources(); }
    }

    /// <summary>
    /// Inserts one calendar row for a branch and date and returns the ExecuteNonQuery row count.
    /// AddDay reaches it only after ExistsDay has found no row. A branchID equal to the literal
    /// tested first returns -1 before any parameter is built or connection opened.
    /// </summary>
    private int AddNewDate(string branchID, DateTime date, WorkDayType type, string description, string notes)
    {
      if (branchID == "00000000-0000-0000-0000-000000000000")
        return -1;

      // Convert.ToInt16 throws FormatException on non-numeric text and OverflowException outside
      // the Int16 range, in both cases before a connection is opened.
      SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
      spBranchID.Value = Convert.ToInt16(branchID);

      SqlParameter spCentury = new SqlParameter("@Century", SqlDbType.Int);
      // Integer division drops the last two digits of the year, so 1987 gives century 19. It is
      // sent alongside the full year, month and day.
      spCentury.Value = date.Year / 100;

      SqlParameter spYear = new SqlParameter("@Year", SqlDbType.Int);
      spYear.Value = date.Year;

      SqlParameter spMonth = new SqlParameter("@Month", SqlDbType.Int);
      spMonth.Value = date.Month;

      SqlParameter spDay = new SqlParameter("@Day", SqlDbType.Int);
      spDay.Value = date.Day;

      SqlParameter spIsWorkDay = new SqlParameter("@IsWorkDay", SqlDbType.Int);
      // True only for WorkDay. Holiday, FloatingHoliday and every other type send false, while the
      // numeric enum value goes separately in @WorkDayType.
      spIsWorkDay.Value = (type == WorkDayType.WorkDay);

      SqlParameter spWorkDayType = new SqlParameter("@WorkDayType", SqlDbType.Int);
      spWorkDayType.Value = (int)type;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar, 100);
      spDescription.Value = description;

      SqlParameter spNotes = new SqlParameter("@Notes", SqlDbType.Text);
      spNotes.Value = notes;

      // Parameter names must match the placeholders in the AddNewDate resource query. SqlClient
      // binds them by name, so their order in the array does not matter.
      return ExecuteNonQuery(GetQueryStatement("AddNewDate"),
        new SqlParameter[] { spBranchID, spCentury, spYear, spMonth, spDay, spIsWorkDay, spWorkDayType, spDescription, spNotes });
    }

    /// <summary>
    /// Adds a WorkDay if not present otherwise it modifies
    /// </summary>
    /// <param name="branchID">For Default Calendar BranchID must be 0 or 1.  For Custom Calendar BranchID must be 2 or higher.</param>

    public int AddDay(string branchID, DateTime date, WorkDayType type, string description, string notes)
    {
      // A two-step upsert: ExistsDay reads on one connection, then UpdateWorkDay or AddNewDate
      // writes on another. The result is that call's row count, or -1 from AddNewDate's early
      // exit.
      if (ExistsDay(branchID, date))
      {
        return UpdateWorkDay(branchID, date, (WorkDayType)type, description, notes);
      }

      else
        return AddNewDate(branchID, date, (WorkDayType)type, description, notes);
    }



    /// <summary>
    /// Adds a work time shift for an instance.  Instances are created for specific dates.
    /// </summary>
    public int AddWorkTimeShift(string shiftOwnerID, int shiftOwnerType, string dayID,
      int startHour, int startMinute, double duration, string description)
    {
      return AddWorkTimeShift(Convert.ToInt32(shiftOwnerID), shiftOwnerType, Convert.ToInt32(dayID), startHour,
        startMinute, duration, description);
    }

    private int AddWorkTimeShift(int shiftOwnerID, int shiftOwnerType, int dayID,
      int startHour, int startMinute, double duration, string description)
    {
      return 0;
    }

    private int AddWorkTimeShift(Guid shiftOwnerID, int shiftOwnerType, Guid dayID,
      int startHour, int startMinute, double duration, string description)
    {
      SqlParameter spShiftOwnerID = new SqlParameter("@ShiftOwnerID", SqlDbType.UniqueIdentifier);
      spShiftOwnerID.Value = shiftOwnerID;

      SqlParameter spShiftOwnerType = new SqlParameter("@ShiftOwnerType", SqlDbType.Int);
      spShiftOwnerType.Value = shiftOwnerType;

      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.UniqueIdentifier);
      spDayID.Value = dayID;

      SqlParameter spStartHour = new SqlParameter("@StartHour", SqlDbType.Int);
      spStartHour.Value = startHour;

      SqlParameter spStartMinute = new SqlParameter("@StartMinute", SqlDbType.Int);
      spStartMinute.Value = startMinute;

      SqlParameter spDuration = new SqlParameter("@Duration", SqlDbType.Real);
      spDuration.Value = duration;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar);
      spDescription.Value = description;

      return ExecuteNonQuery(GetQueryStatement("AddWorkTimeShift"),
        new SqlParameter[] { spShiftOwnerID, spShiftOwnerType, spDayID, spStartHour, spStartMinute, spDuration, spDescription });
    }

    /// <summary>
    /// Only the Year of from and to is used, while date supplies the month and day. With from in
    /// year N and to in year N+2, AddDay runs three times. If from's year is after to's year, the
    /// loop never runs and -1 is returned.
    /// </summary>
    public int AddHoliday(string branchID, DateTime date, string description, DateTime from, DateTime to)
    {
      int retVal = -1;

      for (int year = from.Year; year <= to.Year; year++)
      {
        // A February 29 source date throws ArgumentOutOfRangeException at the first non-leap year
        // in the range.
        DateTime oDate = new DateTime(year, date.Month, date.Day);
        retVal = AddDay(branchID, oDate, WorkDayType.Holiday, description, String.Empty);
        // The first negative AddDay result stops the loop and is returned as is. Otherwise retVal
        // is reset to 1, so success reports 1 rather than a total of rows.
        if (retVal < 0)
          break;
        retVal = 1;
      }

      return retVal;
    }
    /// <summary>
    /// Adds weekly days according with specified WorkDayType
    /// </summary>
    /// <param name="branchID">For Default Calendar BranchID must be 0 or 1.  For Custom Calendar BranchID must be 2 or higher.</param>
    public int AddWeekly(DateTime from, DateTime to, string branchID, WorkDayType dayType, params DayOfWeek[] days)
    {
      int iRetVal = -1;

      DateTime dtIter = from;
      // Compares full DateTime values, time of day included. Each calendar day from from up to to
      // is visited once, but from at 10:00 and to at 09:00 on the same day gives no iteration at
      // all.
      while ((to - dtIter).TotalDays >= 0)
      {
        // A plain membership test, so listing a weekday twice in days still calls AddDay only once
        // per matching date. Negative AddDay results are added into the total and do not stop the
        // loop.
        if (Array.IndexOf(days, dtIter.DayOfWeek) >= 0)
        {
          // The result adds up the AddDay row counts. An empty days array, or a span with no
          // matching weekday, gives -1.
          iRetVal = (iRetVal < 0 ? 0 : iRetVal) + AddDay(branchID, dtIter, dayType, String.Empty, String.Empty);
        }
        dtIter = dtIter.AddDays(1);
      }
      return iRetVal;
    }

    /// <summary>
    /// Adds a FloatingHoliday
    /// </summary>
    public int AddFlotingHoliday(string branchID, int month,
      DayOfWeek dayofWeek, FloatingOfMonth doubleingofMonth, string description,
      DateTime from, DateTime to)
    {
      // Same year loop and result rule as AddHoliday. The day number is recomputed for every year,
      // because the same weekday position falls on a different date each year.
      int retVal = -1;

      for (int year = from.Year; year <= to.Year; year++)
      {
        // month must be 1 to 12, or the DateTime constructors here and in FindFloatingDay throw
        // ArgumentOutOfRangeException.
        DateTime date = new DateTime(year, month, FindFloatingDay(year, month, dayofWeek, doubleingofMonth));
        retVal = AddDay(branchID, date, WorkDayType.FloatingHoliday, description, String.Empty);

        if (retVal < 0)
          break;
        retVal = 1;
      }

      return retVal;
    }
    /// <summary>
    /// Returns the day-of-month number of a given weekday occurrence in a month. The arithmetic
    /// relies on DayOfWeek numbering Sunday as 0 through Saturday as 6.
    /// </summary>
    int FindFloatingDay(int year, int month, DayOfWeek dayofWeek, FloatingOfMonth doubleingofMonth)
    {
      DateTime _day = new DateTime(year, month, 1);
      int tday = (int)_day.DayOfWeek;
      int thisday = (int)dayofWeek;

      // For any value but Last, the code first finds the first matching weekday, then adds
      // (int)doubleingofMonth whole weeks: 0 keeps the first occurrence and 1 gives the second. A
      // count that passes the month end rolls into the next month through AddDays, and the
      // returned Day is then that month's number.
      if (doubleingofMonth != FloatingOfMonth.Last)
      {
        //Set to first occurence of wanted dayofWeek 
        if (tday <= thisday)
        {
          // The wanted weekday is the same as or later than the 1st, so step forward by the gap.
          // If the 1st is a Monday (1) and Thursday (4) is wanted, adding 3 days lands on the 4th.
          _day = _day.AddDays(thisday - tday);
        }
        else
        {
          // The wanted weekday has already passed in the first week, so wrap into the next week.
          // If the 1st is a Friday (5) and Monday (1) is wanted, 1 + (7 - 5) = 3 days lands on the
          // 4th.
          _day = _day.AddDays((thisday + (7 - tday)));
        }
        //Set to correct week of month
        _day = _day.AddDays((int)doubleingofMonth * 7);
      }
      else
      {
        // Moving one month forward from the 1st and back one day gives the last day for 28-, 29-,
        // 30- and 31-day months alike.
        _day = _day.AddMonths(1).AddDays(-1);//Gets last day of month
        int daycount = _day.Day;
        tday = ((int)_day.DayOfWeek);
        // tday follows the weekday as the loop steps back, without reading DayOfWeek again.
        // Example: day 31 is a Tuesday (2) and Friday (5) is wanted. The steps are 30 (1), 29 (0),
        // 28 (wraps to 6) and 27 (5), which matches, so 27 is returned. A match always comes
        // within seven steps, inside the 14-step bound.
        for (int i = daycount; i > daycount - 14; i--)//Looks at the last 14 days of the month
        {
          if (tday == thisday)
            break;
          _day = _day.AddDays(-1);
          // Wrap Sunday (0) to 7 so the decrement below yields Saturday (6).
          if (tday == 0)
            tday = 7;
          tday--;
        }
      }
      return _day.Day;
    }
    /// <summary>
    /// Adds a work time shift for a BranchShift.  Shifts are created for the entire validity of the calendar.
    /// </summary>
    public int AddBranchShift(string branchID, int startHour, int startMinute, double duration, string description)
    {
      // Writes a shift that applies to the whole calendar for one branch. The literal check
      // returns -1 without any database call.
      if (branchID == "00000000-0000-0000-0000-000000000000")
        return -1;

      SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
      // The text is parsed with Convert.ToInt16 and sent as TinyInt. Non-numeric or out-of-range
      // text throws before a connection opens.
      spBranchID.Value = Convert.ToInt16(branchID);

      SqlParameter spStartHour = new SqlParameter("@StartHour", SqlDbType.Int);
      spStartHour.Value = startHour;

      SqlParameter spStartMinute = new SqlParameter("@StartMinute", SqlDbType.Int);
      spStartMinute.Value = startMinute;

      SqlParameter spDuration = new SqlParameter("@Duration", SqlDbType.Real);
      spDuration.Value = duration;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar);
      spDescription.Value = description;

      return ExecuteNonQuery(GetQueryStatement("AddBranchShift"),
        new SqlParameter[] { spBranchID, spStartHour, spStartMinute, spDuration, spDescription });
    }

    /// <summary>
    /// Adds a work time shift for a Company.  Shifts are created for the entire validity of the calendar.
    /// </summary>
    public int AddCompanyShift(string companyID, int startHour, int startMinute, double duration, string description)
    {
      if (companyID == "00000000-0000-0000-0000-000000000000")
        return -1;

      // Company IDs, unlike branch IDs, are parsed with Convert.ToInt32 and sent as Int.
      SqlParameter spCompanyID = new SqlParameter("@CompanyID", SqlDbType.Int);
      spCompanyID.Value = Convert.ToInt32(companyID);

      SqlParameter spStartHour = new SqlParameter("@StartHour", SqlDbType.Int);
      spStartHour.Value = startHour;

      SqlParameter spStartMinute = new SqlParameter("@StartMinute", SqlDbType.Int);
      spStartMinute.Value = startMinute;

      SqlParameter spDuration = new SqlParameter("@Duration", SqlDbType.Real);
      spDuration.Value = duration;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar);
      spDescription.Value = description;

      return ExecuteNonQuery(GetQueryStatement("AddCompanyShift"),
        new SqlParameter[] { spCompanyID, spStartHour, spStartMinute, spDuration, spDescription });
    }

    /// <summary>
    /// Adds a work time shift for a Department.  Shifts are created for the entire validity of the calendar.
    /// </summary>
    public int AddDepartmentShift(string departmentID, int startHour, int startMinute, double duration, string description)
    {
      if (departmentID == "00000000-0000-0000-0000-000000000000")
        return -1;

      SqlParameter spDepartmentID = new SqlParameter("@DepartmentID", SqlDbType.Int);
      // Convert.ToInt32 throws FormatException for non-numeric text. Nothing is sent in
      // that case.
      spDepartmentID.Value = Convert.ToInt32(departmentID);

      SqlParameter spStartHour = new SqlParameter("@StartHour", SqlDbType.Int);
      spStartHour.Value = startHour;

      SqlParameter spStartMinute = new SqlParameter("@StartMinute", SqlDbType.Int);
      spStartMinute.Value = startMinute;

      SqlParameter spDuration = new SqlParameter("@Duration", SqlDbType.Real);
      spDuration.Value = duration;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar);
      spDescription.Value = description;

      return ExecuteNonQuery(GetQueryStatement("AddDepartmentShift"),
        new SqlParameter[] { spDepartmentID, spStartHour, spStartMinute, spDuration, spDescription });
    }

    /// <summary>
    /// Adds a work time shift for a DepartmentShift.  Shifts are created for a specific day.
    /// </summary>
    public int AddDepartmentShiftInstance(string departmentID, string dayID, int startHour,
        int startMinute, double duration, string description)
    {
      // Both IDs must pass the literal check. If either one equals it, the method returns -1 and
      // nothing is sent.
      if (departmentID == "00000000-0000-0000-0000-000000000000")
        return -1;
      if (dayID == "00000000-0000-0000-0000-000000000000")
        return -1;

      SqlParameter spDepartmentID = new SqlParameter("@DepartmentID", SqlDbType.Int);
      spDepartmentID.Value = Convert.ToInt32(departmentID);

      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.Int);
      spDayID.Value = Convert.ToInt32(dayID);

      SqlParameter spStartHour = new SqlParameter("@StartHour", SqlDbType.Int);
      spStartHour.Value = startHour;

      SqlParameter spStartMinute = new SqlParameter("@StartMinute", SqlDbType.Int);
      spStartMinute.Value = startMinute;

      SqlParameter spDuration = new SqlParameter("@Duration", SqlDbType.Real);
      spDuration.Value = duration;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar);
      spDescription.Value = description;

      return ExecuteNonQuery(GetQueryStatement("AddDepartmentShiftInstance"),
        new SqlParameter[] { spDepartmentID, spDayID, spStartHour, spStartMinute, spDuration, spDescription });
    }

    /// <summary>
    /// There is no literal check here, so any text reaches Convert.ToInt32. A non-numeric resource
    /// or day ID throws before a connection opens.
    /// </summary>
    public int AddResourceAppointment(string resourceID, string dayID,
      int startHour, int startMinute, double duration,
      int appointmentType, string subject, string location, string description)
    {
      SqlParameter spResourceID = new SqlParameter("@ResourceID", SqlDbType.Int);
      spResourceID.Value = Convert.ToInt32(resourceID);

      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.Int);
      spDayID.Value = Convert.ToInt32(dayID);

      SqlParameter spStartHour = new SqlParameter("@StartHour", SqlDbType.Int);
      spStartHour.Value = startHour;

      SqlParameter spStartMinute = new SqlParameter("@StartMinute", SqlDbType.Int);
      spStartMinute.Value = startMinute;

      SqlParameter spDuration = new SqlParameter("@Duration", SqlDbType.Real);
      spDuration.Value = duration;

      SqlParameter spAppointmentType = new SqlParameter("@AppointmentType", SqlDbType.Int);
      spAppointmentType.Value = appointmentType;

      SqlParameter spSubject = new SqlParameter("@Subject", SqlDbType.VarChar);
      spSubject.Value = subject;

      SqlParameter spLocation = new SqlParameter("@Location", SqlDbType.VarChar);
      spLocation.Value = location;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar);
      spDescription.Value = description;

      return ExecuteNonQuery(GetQueryStatement("AddResourceAppointment"),
        new SqlParameter[] { spResourceID, spDayID, spStartHour, spStartMinute, spDuration, spAppointmentType, spSubject, spLocation, spDescription });
    }

    #region Delete operations

    /// <summary>
    /// Deletes instance for a work time shift.
    /// </summary>
    public int DeleteWorkDayShift(string dayID)
    {
      return DeleteWorkDayShift(Convert.ToInt32(dayID));
    }

    private int DeleteWorkDayShift(int dayID)
    {
      return 0;
    }

    private int DeleteWorkDayShift(Guid dayID)
    {
      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.UniqueIdentifier);
      spDayID.Value = dayID;

      return ExecuteNonQuery(GetQueryStatement("DeleteWorkDayShift"),
        new SqlParameter[] { spDayID });
    }

    /// <summary>
    /// Deletes an instance for the specified Owner(eg. Department, Company, etc), type and day.
    /// </summary>
    public int DeleteShiftInstance(string shiftOwnerID, int shiftOwnerType, string dayID)
    {
      return this.DeleteShiftInstance(Convert.ToInt32(shiftOwnerID), shiftOwnerType, Convert.ToInt32(dayID));
    }

    private int DeleteShiftInstance(int shiftOwnerID, int shiftOwnerType, int dayID)
    {
      return 0;
    }

    private int DeleteShiftInstance(Guid shiftOwnerID, int shiftOwnerType, Guid dayID)
    {
      SqlParameter spShiftOwnerID = new SqlParameter("@ShiftOwnerID", SqlDbType.UniqueIdentifier);
      spShiftOwnerID.Value = shiftOwnerID;

      SqlParameter spShiftOwnerType = new SqlParameter("@ShiftOwnerType", SqlDbType.Int);
      spShiftOwnerType.Value = shiftOwnerType;

      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.UniqueIdentifier);
      spDayID.Value = dayID;

      return ExecuteNonQuery(GetQueryStatement("DeleteShiftInstance"),
        new SqlParameter[] { spShiftOwnerID, spShiftOwnerType, spDayID });
    }
    /// <summary>
    /// Deletes the shift for the CompanyShift
    /// </summary>
    public int DeleteCompanyShift(string companyID)
    {
      // There is no literal check, unlike AddCompanyShift. The ID is parsed with Convert.ToInt32
      // before anything is sent.
      SqlParameter spCompanyID = new SqlParameter("@CompanyID", SqlDbType.Int);
      spCompanyID.Value = Convert.ToInt32(companyID);

      return ExecuteNonQuery(GetQueryStatement("DeleteCompanyShift"),
        new SqlParameter[] { spCompanyID });
    }
    /// <summary>
    /// Deletes the shift for the BranchShift
    /// </summary>
    public int DeleteBranchShift(string branchID)
    {
      // Declared as TinyInt like the other branch parameters, but given an Int32 value from
      // Convert.ToInt32.
      SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
      spBranchID.Value = Convert.ToInt32(branchID);

      return ExecuteNonQuery(GetQueryStatement("DeleteBranchShift"),
        new SqlParameter[] { spBranchID });
    }
    /// <summary>
    /// Deletes the shift for the DepartmentShift
    /// </summary>
    public int DeleteDepartmentShift(string departmentID)
    {
      SqlParameter spDepartmentID = new SqlParameter("@DepartmentID", SqlDbType.Int);
      spDepartmentID.Value = Convert.ToInt32(departmentID);

      return ExecuteNonQuery(GetQueryStatement("DeleteDepartmentShift"),
        new SqlParameter[] { spDepartmentID });
    }

    /// <summary>
    /// Deletes the instance for the DepartmentShift
    /// </summary>
    public int DeleteDepartmentShiftInstance(string departmentID, string dayID)
    {
      SqlParameter spDepartmentID = new SqlParameter("@DepartmentID", SqlDbType.Int);
      spDepartmentID.Value = Convert.ToInt32(departmentID);

      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.Int);
      spDayID.Value = Convert.ToInt32(dayID);

      return ExecuteNonQuery(GetQueryStatement("DeleteDepartmentShift"),
        new SqlParameter[] { spDepartmentID, spDayID });
    }
    #endregion
    /// <summary>
    /// Updates the WorkDayType
    /// </summary>
    /// <param name="type">WorkDayType.WorkDay or WorkDayType.Holiday or WorkDayType.NonWork  or WorkDayType.SpecialWork</param>
    public int UpdateWorkDayByID(string dayID, WorkDayType type)
    {
      // Sends only the numeric day ID and the two type values. No date, description or notes are
      // passed.
      SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.Int);
      spDayID.Value = Convert.ToInt32(dayID);

      SqlParameter spIsWorkDay = new SqlParameter("@IsWorkDay", SqlDbType.Int);
      spIsWorkDay.Value = (type == WorkDayType.WorkDay);

      SqlParameter spWorkDayType = new SqlParameter("@WorkDayType", SqlDbType.Int);
      spWorkDayType.Value = (int)type;

      return ExecuteNonQuery(GetQueryStatement("UpdateWorkDayByID"),
        new SqlParameter[] { spDayID, spIsWorkDay, spWorkDayType });
    }

    /// <summary>
    /// Called by AddDay once ExistsDay has found the row. It uses the same nine parameter names and
    /// types as AddNewDate, so both resource queries are keyed by branch plus century, year, month
    /// and day.
    /// </summary>
    public int UpdateWorkDay(string branchID, DateTime date, WorkDayType type, string description, string notes)
    {
      SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
      spBranchID.Value = branchID;

      SqlParameter spCentury = new SqlParameter("@Century", SqlDbType.Int);
      spCentury.Value = date.Year / 100;

      SqlParameter spYear = new SqlParameter("@Year", SqlDbType.Int);
      spYear.Value = date.Year;

      SqlParameter spMonth = new SqlParameter("@Month", SqlDbType.Int);
      spMonth.Value = date.Month;

      SqlParameter spDay = new SqlParameter("@Day", SqlDbType.Int);
      spDay.Value = date.Day;

      SqlParameter spIsWorkDay = new SqlParameter("@IsWorkDay", SqlDbType.Int);
      spIsWorkDay.Value = (type == WorkDayType.WorkDay);

      SqlParameter spWorkDayType = new SqlParameter("@WorkDayType", SqlDbType.Int);
      spWorkDayType.Value = (int)type;

      SqlParameter spDescription = new SqlParameter("@Description", SqlDbType.VarChar, 100);
      spDescription.Value = description;

      SqlParameter spNotes = new SqlParameter("@Notes", SqlDbType.Text);
      spNotes.Value = notes;

      return ExecuteNonQuery(GetQueryStatement("UpdateWorkDay"),
        new SqlParameter[] { spBranchID, spCentury, spYear, spMonth, spDay, spIsWorkDay, spWorkDayType, spDescription, spNotes });
    }

    #region Checking operations

    /// <summary>
    /// Returns true when the ExistsDate query yields at least one row. The row's columns are never
    /// read.
    /// </summary>
    public bool ExistsDay(string branchID, DateTime date)
    {
      bool bRetVal = false;

      using (SqlConnection cnn = new SqlConnection(m_sConnectionString))
      {
        cnn.Open();

        SqlCommand cmd = new SqlCommand(GetQueryStatement("ExistsDate"), cnn);
        cmd.CommandType = CommandType.Text;

        SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
        // Parsed with Convert.ToInt32, whereas GetDayType uses Convert.ToInt16. The parse runs
        // after the connection is open, and on failure the using block still closes it.
        spBranchID.Value = Convert.ToInt32(branchID);
        cmd.Parameters.Add(spBranchID);

        SqlParameter spCentury = new SqlParameter("@Century", SqlDbType.Int);
        spCentury.Value = date.Year / 100;
        cmd.Parameters.Add(spCentury);

        SqlParameter spYear = new SqlParameter("@Year", SqlDbType.Int);
        spYear.Value = date.Year;
        cmd.Parameters.Add(spYear);

        SqlParameter spMonth = new SqlParameter("@Month", SqlDbType.Int);
        spMonth.Value = date.Month;
        cmd.Parameters.Add(spMonth);

        SqlParameter spDay = new SqlParameter("@Day", SqlDbType.Int);
        spDay.Value = date.Day;
        cmd.Parameters.Add(spDay);

        // Only the first Read matters. If ExecuteReader throws before dr.Close runs, the using
        // block still disposes the connection.
        SqlDataReader dr = cmd.ExecuteReader();
        if (dr.Read())
          bRetVal = true;

        dr.Close();
        cnn.Close();
      }
      return bRetVal;
    }

    /// <summary>
    /// Returns the WorkDayType column of the day with this numeric ID, or -1 when no row matches.
    /// </summary>
    public int GetDayTypeByID(string dayID)
    {
      int iRetVal = -1;

      using (SqlConnection cnn = new SqlConnection(m_sConnectionString))
      {
        cnn.Open();

        SqlCommand cmd = new SqlCommand(GetQueryStatement("GetDayTypeByID"), cnn);
        cmd.CommandType = CommandType.Text;

        SqlParameter spDayID = new SqlParameter("@DayID", SqlDbType.Int);
        spDayID.Value = Convert.ToInt32(dayID);
        cmd.Parameters.Add(spDayID);

        SqlDataReader dr = cmd.ExecuteReader();
        // The (int) cast unboxes, so the column must come back as a non-null int. A DBNull or any
        // other type throws InvalidCastException.
        if (dr.Read())
          iRetVal = (int)dr["WorkDayType"];

        dr.Close();
        cnn.Close();
      }
      return iRetVal;
    }
    /// <summary>
    /// The same lookup as GetDayTypeByID, keyed by branch and the split date parts instead of an
    /// ID. -1 means no row matched.
    /// </summary>
    public int GetDayType(string branchID, DateTime date)
    {
      int iRetVal = -1;

      using (SqlConnection cnn = new SqlConnection(m_sConnectionString))
      {
        cnn.Open();

        SqlCommand cmd = new SqlCommand(GetQueryStatement("GetDayType"), cnn);
        cmd.CommandType = CommandType.Text;

        SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
        spBranchID.Value = Convert.ToInt16(branchID);
        cmd.Parameters.Add(spBranchID);

        SqlParameter spCentury = new SqlParameter("@Century", SqlDbType.Int);
        spCentury.Value = date.Year / 100;
        cmd.Parameters.Add(spCentury);

        SqlParameter spYear = new SqlParameter("@Year", SqlDbType.Int);
        spYear.Value = date.Year;
        cmd.Parameters.Add(spYear);

        SqlParameter spMonth = new SqlParameter("@Month", SqlDbType.Int);
        spMonth.Value = date.Month;
        cmd.Parameters.Add(spMonth);

        SqlParameter spDay = new SqlParameter("@Day", SqlDbType.Int);
        spDay.Value = date.Day;
        cmd.Parameters.Add(spDay);

        SqlDataReader dr = cmd.ExecuteReader();
        if (dr.Read())
          iRetVal = (int)dr["WorkDayType"];

        dr.Close();
        cnn.Close();
      }
      return iRetVal;
    }
    #endregion

    #region Selection

    public DataSet GetBranchByCompanyID(string companyID)
    {
      DataSet dsResults = new DataSet();

      SqlParameter spCompanyID = new SqlParameter("@CompanyID", SqlDbType.UniqueIdentifier);
      spCompanyID.Value = companyID;

      // ExecuteDataSet fills one DataSet, with one table for each result set the query returns.
      return this.ExecuteDataSet(GetQueryStatement("GetBranchByCompanyID"), new SqlParameter[] { spCompanyID });
    }

    public DataSet GetDepartmentByBranchID(string branchID)
    {
      DataSet dsResults = new DataSet();

      SqlParameter spBranchID = new SqlParameter("@BranchID", SqlDbType.TinyInt);
      spBranchID.Value = Convert.ToInt16(branchID);

      return this.ExecuteDataSet(GetQueryStatement("GetDepartmentByBranchID"), new SqlParameter[] { spBranchID });
    }

    public DataSet GetCompanies()
    {
      DataSet dsResults = new DataSet();
      // An empty parameter array is valid: the loop in ExecuteDataSet adds nothing and the text
      // runs as is.
      return this.ExecuteDataSet(GetQueryStatement("GetCompanies"), new SqlParameter[] { });
    }

    public DataSet GetCompanyByName(string companyName)
    {
      DataSet dsResults = new DataSet();

      SqlParameter spCompanyName = new SqlParameter("@CompanyName", SqlDbType.VarChar);
      spCompanyName.Value = companyName;

      return this.ExecuteDataSet(GetQueryStatement("GetCompanyByName"), new SqlParameter[] { spCompanyName });
    }
    #endregion
    #region Resources
    public DataSet GetResources()
    {
      DataSet dsResults = new DataSet();

      return this.ExecuteDataSet(GetQueryStatement("GetResources"), new SqlParameter[] { });
    }
    #endregion
    /// <summary>
    /// Runs commandText as plain SQL on a new connection and returns the filled DataSet. Fill
    /// leaves an already open connection open, so the using block is what closes it.
    /// </summary>
    private DataSet ExecuteDataSet(string commandText, SqlParameter[] sqlParams)
    {
      DataSet dsRetVal = new DataSet();

      using (SqlConnection cnn = new SqlConnection(m_sConnectionString))
      {
        cnn.Open();

        SqlCommand cmd = new SqlCommand(commandText, cnn);
        cmd.CommandType = CommandType.Text;

        // sqlParams must not be null, because Length is read after the connection is already open.
        for (int i = 0; i < sqlParams.Length; i++)
        {
          cmd.Parameters.Add(sqlParams[i]);
        }

        SqlDataAdapter da = new SqlDataAdapter(cmd);
        da.Fill(dsRetVal);

        // A SqlParameter can belong to only one parameter collection at a time. Clearing detaches
        // these objects so a caller can add them to another command without an ArgumentException.
        cmd.Parameters.Clear();

        cnn.Close();
      }
      return dsRetVal;
    }

    /// <summary>
    /// Returns the rows-affected count from SqlCommand.ExecuteNonQuery. That count is -1 when the
    /// statement reports none, for example under SET NOCOUNT ON, and AddHoliday and
    /// AddFlotingHoliday treat any negative result as failure.
    /// </summary>
    public int ExecuteNonQuery(string commandText, SqlParameter[] sqlParams)
    {
      int iRetVal = -1;

      using (SqlConnection cnn = new SqlConnection(m_sConnectionString))
      {
        cnn.Open();

        SqlCommand cmd = new SqlCommand(commandText, cnn);
        cmd.CommandType = CommandType.Text;

        // An empty array runs the text with no parameters. A null array throws after the
        // connection has opened.
        for (int i = 0; i < sqlParams.Length; i++)
        {
          cmd.Parameters.Add(sqlParams[i]);
        }

        iRetVal = cmd.ExecuteNonQuery();

        // Detaches the parameters for the same reason as in ExecuteDataSet.
        cmd.Parameters.Clear();

        cnn.Close();
      }
      return iRetVal;
    }

    /// <summary>
    /// Binds to the embedded resource named by baseName in the assembly of this object's runtime
    /// type, so a subclass from another assembly would look in its own assembly. Resources load on
    /// first lookup, so a wrong name surfaces as MissingManifestResourceException at the first
    /// GetQueryStatement call, not here.
    /// </summary>
    private void LoadConfiguration()
    {
      string baseName = "ZALDETIA.WinControls.Data.Query";
      Assembly oAssembly = Assembly.GetAssembly(this.GetType());
      rmQuery = new ResourceManager(baseName, oAssembly);
    }

    /// <summary>
    /// Gets the value for the specified key on the query resource file.
    /// </summary>
    /// <param name="QueryID">The key for the query.</param>
    /// <returns>string with the value</returns>
    public string GetQueryStatement(string QueryID)
    {
      object tobj;
      string retStr = String.Empty;

      // GetObject returns null for an unknown key, and Convert.ToString turns null into an empty
      // string. A misspelt key therefore fails only when the command runs, not here.
      tobj = rmQuery.GetObject(QueryID);
      return Convert.ToString(tobj);
    }
  }
}
