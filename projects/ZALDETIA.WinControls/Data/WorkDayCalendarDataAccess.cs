/*
 * Reads and writes companies, branches, departments, preset holidays, weekday presets, floating
 * holidays, per-branch calendar days, shift templates and dated shift instances in SQL Server
 * through ADO.NET. Each querying method opens its own connection through GetConnection, fills a
 * DataSet, maps rows to objects with the private Fill helpers and closes the connection. Saves
 * reuse the same SELECT with a SqlCommandBuilder so that adapter.Update can issue the INSERT,
 * UPDATE or DELETE. Public string-ID methods branch on the schema flag: integer IDs go to
 * overloads that return empty objects or zero without querying, and GUID IDs go to the querying
 * overloads.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using ZALDETIA.WinControls.Component;

namespace ZALDETIA.WinControls.Data
{
	/// <summary>
	/// An instance keeps only a connection string and the schema flag. No connection or DataSet
	/// lives past a single method call. Nested lookups (a company's branches, a branch's
	/// departments, a day's shifts) each open a second connection while the caller's connection is
	/// still open.
	/// </summary>
	public class WorkDayCalendarDataAccess : IDisposable, ICalendarDataAccess
	{
		/// <summary>
		/// GetConnection reads this on every call, so a new value set through ConnectionString
		/// takes effect on the next query without recreating the object.
		/// </summary>
		private string m_sConnectionString;
		/// <summary>
		/// Only the constructor sets this. When true, most string IDs go through Convert.ToInt32 to
		/// the integer overloads. When false, they go through the Guid constructor, so a malformed
		/// string throws before any query runs.
		/// </summary>
		private bool m_bUseFENMEROSchema;

		public string ConnectionString 
		{
			get { return m_sConnectionString; }
			set { m_sConnectionString = value; }
		}

		#region Initialization
		/// <summary>
		/// Nothing is validated or opened here; the first database contact happens in the first
		/// query method called.
		/// </summary>
		public WorkDayCalendarDataAccess(string connectionString, bool UseFENMEROSchema)
		{
			m_bUseFENMEROSchema = UseFENMEROSchema;
			m_sConnectionString = connectionString;
		}
		#endregion //Initialization

		#region IDisposable - Dispose
		/// <summary>
		/// There is nothing to release, because connections are opened and closed inside the query
		/// methods rather than held by the instance.
		/// </summary>
		public void Dispose() 
		{
		}
		#endregion //IDisposable

		#region Public - Companies
		/// <summary>
		/// Returns null rather than an empty collection when the Company table has no rows, so
		/// callers must check before iterating. Each company's branches are loaded through the
		/// public string overload, and each branch then loads its departments. One call therefore
		/// issues one company query, plus one query per company and one per branch.
		/// </summary>
		public CompanyCollection GetAllCompanies()
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CompanyCollection companies = null;

			connection = GetConnection();

			sql = "SELECT CompanyID, Name FROM Company " + 
				"ORDER BY Name";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Company");

			if (ds.Tables["Company"].Rows.Count > 0)
			{
				companies = new CompanyCollection();
				for (int i=0;i<ds.Tables["Company"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["Company"].Rows[i];

					Company company = new Company();

					FillCompany(company, row);
					company.Branches = GetBranchesForCompany(company.ID);
					companies.Add(company);
				}
			}
			ds.Clear();
		
			connection.Close();

			return companies;
		}

		/// <summary>
		/// With the FENMERO schema flag set, IDs are integers, and the integer overloads return empty
		/// objects without querying. Otherwise the string must parse as a GUID or the constructor
		/// throws.
		/// </summary>
		public Company GetCompany(System.String companyID)
		{
			if (m_bUseFENMEROSchema)
				return GetCompany(Convert.ToInt32(companyID));
			else
				return GetCompany(new System.Guid(companyID));
		}
		private Company GetCompany(int companyID)
		{
			Company company = new Company();

			return company;
		}
		/// <summary>
		/// An empty GUID returns null without opening a connection. Any other value is concatenated
		/// into the WHERE clause in the Guid's standard hyphenated text form, and only the first
		/// matching row is mapped.
		/// </summary>
		private Company GetCompany(System.Guid companyID)
		{
			if (companyID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Company company = null;

			connection = GetConnection();

			sql = "SELECT CompanyID, Name FROM Company " + 
				"WHERE CompanyID = '" + companyID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Company");

			if (ds.Tables["Company"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["Company"].Rows[0];
				company = new Company();
				FillCompany(company, row);
				company.Branches = GetBranchesForCompany(company.ID);
			}
			ds.Clear();
		
			connection.Close();

			return company;
		}

		/// <summary>
		/// Finds the owning company through a join on Branch.CompanyID, with the branch's ID passed
		/// as a parameter. A null branch, or a branch with no stored row, returns null. The
		/// company's whole branch list is reloaded, so on the GUID path the result holds new Branch
		/// objects, including one for the branch passed in.
		/// </summary>
		public Company GetCompany(Branch branch)
		{
			if (branch == null)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Company company = null;

			connection = GetConnection();

			sql = "SELECT Company.CompanyID, Company.Name FROM Company " + 
				"INNER JOIN Branch ON Company.CompanyID = Branch.CompanyID " +
				"WHERE Branch.BranchID = @BranchID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@BranchID", branch.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Company");

			if (ds.Tables["Company"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["Company"].Rows[0];
				company = new Company();
				FillCompany(company, row);
				company.Branches = GetBranchesForCompany(company.ID);
			}
			ds.Clear();
		
			connection.Close();

			return company;
		}

		/// <summary>
		/// Upsert keyed on company.ID. The SELECT fetches the existing row if there is one. When
		/// none is found, a fresh GUID replaces company.ID on the caller's object before the
		/// insert, so an ID missing from the table is never stored as given. The command builder
		/// derives the INSERT and UPDATE from this SELECT, which is why the SELECT returns the key
		/// column.
		/// </summary>
		public void SaveCompany(Company company)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT CompanyID, Name FROM Company " + 
				"WHERE CompanyID = @CompanyID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@CompanyID", company.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Company");

			DataRow row;
			bool insertRow = false;
			if (ds.Tables["Company"].Rows.Count > 0)
				row = ds.Tables["Company"].Rows[0];
			else
			{
				insertRow = true;
				row = ds.Tables["Company"].NewRow();
				company.ID = System.Guid.NewGuid().ToString();
			}
			// The row is filled after the ID decision so that the new GUID is the value written to
			// CompanyID. The row joins the table only afterwards, and Update then sends one INSERT
			// for an added row or one UPDATE for the modified existing row.
			FillCompanyRow(row, company);
			if (insertRow)
				ds.Tables["Company"].Rows.Add(row);

			adapter.Update(ds, "Company");
			ds.Clear();

			connection.Close();
		}
		#endregion //Companies

		#region Public - Branches
		public BranchCollection GetBranchesForCompany(System.String companyID)
		{
			if (m_bUseFENMEROSchema)
				return GetBranchesForCompany(Convert.ToInt32(companyID));
			else
				return GetBranchesForCompany(new System.Guid(companyID));
		}
		private BranchCollection GetBranchesForCompany(int companyID)
		{
			BranchCollection branches = new BranchCollection();

			return branches;
		}
		/// <summary>
		/// Returns null for an empty GUID and also when the company has no branches; otherwise the
		/// branches come back ordered by name. Each branch's Departments collection costs one extra
		/// query.
		/// </summary>
		private BranchCollection GetBranchesForCompany(System.Guid companyID)
		{
			if (companyID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			BranchCollection branches = null;

			connection = GetConnection();

			sql = "SELECT BranchID, Name, Address1, Address2, " + 
				"City, State, Zip, CountryID, " +
				"Phone, Fax, Email, IsActive, CompanyID FROM Branch " + 
				"WHERE CompanyID = '" + companyID.ToString() + "' " +
				"ORDER BY Name";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Branch");

			if (ds.Tables["Branch"].Rows.Count > 0)
			{
				branches = new BranchCollection();

				for (int i=0;i<ds.Tables["Branch"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["Branch"].Rows[i];

					Branch branch = new Branch();

					FillBranch(branch, row);
					branch.Departments = GetDepartmentsForBranch(branch.ID);
					branches.Add(branch);
				}

			}
			ds.Clear();
		
			connection.Close();

			return branches;
		}

		public Branch GetBranch(string branchID)
		{
			if (m_bUseFENMEROSchema)
				return GetBranch(Convert.ToInt32(branchID));
			else
				return GetBranch(new System.Guid(branchID));
		}
		private Branch GetBranch(int branchID)
		{
			Branch branch = new Branch();

			return branch;
		}
		/// <summary>
		/// An empty GUID returns null without a query. The full branch column list is selected
		/// because FillBranch reads each of these columns by name, and a column missing from the
		/// SELECT would make its IsNull check throw.
		/// </summary>
		private Branch GetBranch(System.Guid branchID)
		{
			if (branchID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Branch branch = null;

			connection = GetConnection();

			sql = "SELECT BranchID, Name, Address1, Address2, " + 
				"City, State, Zip, CountryID, " +
				"Phone, Fax, Email, IsActive, CompanyID FROM Branch " + 
				"WHERE BranchID = '" + branchID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Branch");

			if (ds.Tables["Branch"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["Branch"].Rows[0];
				branch = new Branch();

				FillBranch(branch, row);
				branch.Departments = GetDepartmentsForBranch(branch.ID);
			}
			ds.Clear();
		
			connection.Close();

			return branch;
		}
		/// <summary>
		/// Resolves the branch through Department.BranchID, with DeptID passed as a parameter. The
		/// column list is qualified with Branch. because both joined tables have BranchID and Name
		/// columns, which would otherwise be ambiguous.
		/// </summary>
		public Branch GetBranch(Department department)
		{
			if (department == null)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Branch branch = null;

			connection = GetConnection();

			sql = "SELECT Branch.BranchID, Branch.Name, Branch.Address1, Branch.Address2, " + 
				"Branch.City, Branch.State, Branch.Zip, Branch.CountryID, " +
				"Branch.Phone, Branch.Fax, Branch.Email, Branch.IsActive, Branch.CompanyID FROM Branch " + 
				"INNER JOIN Department ON Branch.BranchID = Department.BranchID " +
				"WHERE Department.DeptID = @DeptID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@DeptID", department.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Branch");

			if (ds.Tables["Branch"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["Branch"].Rows[0];
				branch = new Branch();

				FillBranch(branch, row);
				branch.Departments = GetDepartmentsForBranch(branch.ID);
			}
			ds.Clear();
		
			connection.Close();

			return branch;
		}

		/// <summary>
		/// Same find-or-insert flow as SaveCompany, keyed on branch.ID. On insert, the replacement
		/// GUID is written back to the caller's branch.
		/// </summary>
		public void SaveBranch(Branch branch)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT BranchID, Name, Address1, Address2, " + 
				"City, State, Zip, CountryID, " +
				"Phone, Fax, Email, IsActive, CompanyID FROM Branch " + 
				"WHERE BranchID = @BranchID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@BranchID", branch.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Branch");

			DataRow row;
			bool insertRow = false;
			if (ds.Tables["Branch"].Rows.Count > 0)
				row = ds.Tables["Branch"].Rows[0];
			else
			{
				insertRow = true;
				row = ds.Tables["Branch"].NewRow();
				branch.ID = System.Guid.NewGuid().ToString();
			}
			FillBranchRow(row, branch);
			if (insertRow)
				ds.Tables["Branch"].Rows.Add(row);

			adapter.Update(ds, "Branch");
			ds.Clear();

			connection.Close();
		}
		#endregion //Branchs

		#region Public - Departments
		public DepartmentCollection GetDepartmentsForBranch(string branchID)
		{
			if (m_bUseFENMEROSchema)
				return GetDepartmentsForBranch(Convert.ToInt32(branchID));
			else
				return GetDepartmentsForBranch(new System.Guid(branchID));
		}
		private DepartmentCollection GetDepartmentsForBranch(int branchID)
		{
			DepartmentCollection depts = new DepartmentCollection();

			return depts;
		}
		/// <summary>
		/// Returns null for an empty GUID or for a branch with no departments. Departments load no
		/// child collections, so this is the last level of the company, branch and department
		/// cascade.
		/// </summary>
		private DepartmentCollection GetDepartmentsForBranch(System.Guid branchID)
		{
			if (branchID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			DepartmentCollection depts = null;

			connection = GetConnection();

			sql = "SELECT DeptID, BranchID, Name FROM Department " + 
				"WHERE BranchID = '" + branchID.ToString() + "' " +
				"ORDER BY Name";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Department");

			if (ds.Tables["Department"].Rows.Count > 0)
			{
				depts = new DepartmentCollection();
				for (int i=0;i<ds.Tables["Department"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["Department"].Rows[i];

					Department dept = new Department();

					FillDepartment(dept, row);
					depts.Add(dept);
				}
			}
			ds.Clear();
		
			connection.Close();

			return depts;
		}

		public Department GetDepartment(string departmentID)
		{
			if (m_bUseFENMEROSchema)
				return GetDepartment(Convert.ToInt32(departmentID));
			else
				return GetDepartment(new System.Guid(departmentID));
		}

		private Department GetDepartment(int departmentID)
		{
			Department dept = new Department();

			return dept;
		}

		private Department GetDepartment(System.Guid departmentID)
		{
			if (departmentID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Department dept = null;

			connection = GetConnection();

			sql = "SELECT DeptID, BranchID, Name FROM Department " + 
				"WHERE DeptID = '" + departmentID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Department");

			if (ds.Tables["Department"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["Department"].Rows[0];
				dept = new Department();

				FillDepartment(dept, row);
			}
			ds.Clear();
		
			connection.Close();

			return dept;
		}

		/// <summary>
		/// Keyed on dept.ID. A department whose ID has no stored row gets a new GUID on the
		/// caller's object before it is inserted.
		/// </summary>
		public void SaveDepartment(Department dept)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT DeptID, BranchID, Name FROM Department " + 
				"WHERE DeptID = @DeptID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@DeptID", dept.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Department");

			DataRow row;
			bool insertRow = false;
			if (ds.Tables["Department"].Rows.Count > 0)
				row = ds.Tables["Department"].Rows[0];
			else
			{
				insertRow = true;
				row = ds.Tables["Department"].NewRow();
				dept.ID = System.Guid.NewGuid().ToString();
			}
			FillDepartmentRow(row, dept);
			if (insertRow)
				ds.Tables["Department"].Rows.Add(row);

			adapter.Update(ds, "Department");
			ds.Clear();

			connection.Close();
		}
		#endregion //Departments

		#region Public - Presets
		#region Holidays
		/// <summary>
		/// This query is read-only, so no command builder is attached. Rows come back in calendar
		/// order by month then day, and the method returns null when the table is empty.
		/// FillCalendarDay runs in holiday mode, which takes the ID from HolidayID and assigns no
		/// Year or BranchID, because this table has neither column.
		/// </summary>
		public CalendarDayCollection GetAllPresetHolidays()
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDayCollection holidays = null;

			connection = GetConnection();

			sql = "SELECT HolidayID, [Month], [Day], WorkDayType, Description, Notes " + 
				"FROM PresetHolidays " +
				"ORDER BY [Month], [Day]";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetHolidays");

			if (ds.Tables["PresetHolidays"].Rows.Count > 0)
			{
				holidays = new CalendarDayCollection();
				for (int i=0;i<ds.Tables["PresetHolidays"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["PresetHolidays"].Rows[i];

					CalendarDay day = new CalendarDay();

					FillCalendarDay(day, row, true);
					holidays.Add(day);
				}
			}
			ds.Clear();
		
			connection.Close();

			return holidays;
		}

		public CalendarDay GetPresetHoliday(string holidayID)
		{
			if (m_bUseFENMEROSchema)
				return GetPresetHoliday(Convert.ToInt32(holidayID));
			else
				return GetPresetHoliday(new System.Guid(holidayID));
		}
		private CalendarDay GetPresetHoliday(int holidayID)
		{
			CalendarDay holiday = new CalendarDay();

			return holiday;
		}
		/// <summary>
		/// There is no empty-GUID shortcut here, so an empty ID still runs the query and returns
		/// null only if no row has that ID. The Guid is appended by string concatenation, which
		/// calls its ToString implicitly.
		/// </summary>
		private CalendarDay GetPresetHoliday(System.Guid holidayID)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDay holiday = null;

			connection = GetConnection();

			sql = "SELECT HolidayID, [Month], [Day], WorkDayType, Description, Notes FROM PresetHolidays WHERE HolidayID = '" + holidayID + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetHolidays");

			if (ds.Tables["PresetHolidays"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["PresetHolidays"].Rows[0];
				holiday = new CalendarDay();
				FillCalendarDay(holiday, row, true);
			}
			ds.Clear();
		
			connection.Close();

			return holiday;
		}

		/// <summary>
		/// A new GUID is assigned before the lookup only when the ID is the empty GUID's text, so a
		/// fresh holiday always inserts. A non-empty ID with no stored row is kept and inserted as
		/// given. Example: an empty ID becomes a new GUID, the SELECT finds nothing, NewRow is
		/// filled and added, and Update inserts one row.
		/// </summary>
		public void SavePresetHoliday(CalendarDay holiday)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			
			if (holiday.ID == System.Guid.Empty.ToString())
				holiday.ID = System.Guid.NewGuid().ToString();

			sql = "SELECT HolidayID, [Month], [Day], WorkDayType, Description, Notes " + 
				"FROM PresetHolidays " +
				"WHERE HolidayID = @HolidayID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@HolidayID", holiday.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "PresetHolidays");

			DataRow row;
			bool insertRow = false;
			if (ds.Tables["PresetHolidays"].Rows.Count == 0)
			{
				insertRow = true;
				row = ds.Tables["PresetHolidays"].NewRow();
			}
			else
				row = ds.Tables["PresetHolidays"].Rows[0];

			// Holiday mode writes HolidayID instead of DayID and skips Year, Branch, Century,
			// IsWorkDay and FullDate. Those columns are not in this SELECT, and assigning them
			// would throw ArgumentException from the DataRow indexer.
			FillWorkDayCalendarRow(row, holiday, true);
			if (insertRow)
				ds.Tables["PresetHolidays"].Rows.Add(row);

			adapter.Update(ds, "PresetHolidays");
			ds.Clear();

			connection.Close();
		}
		/// <summary>
		/// Delete only marks the fetched row as Deleted; the following Update sends the DELETE
		/// through the command builder. A holiday whose ID has no row leaves the table unchanged
		/// and raises no error.
		/// </summary>
		public void DeletePresetHoliday(CalendarDay holiday)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;

			sql = "SELECT HolidayID, [Month], [Day], WorkDayType, Description, Notes FROM PresetHolidays WHERE HolidayID = @HolidayID";


			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@HolidayID", holiday.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "PresetHolidays");

			if (ds.Tables["PresetHolidays"].Rows.Count > 0)
			{
				ds.Tables["PresetHolidays"].Rows[0].Delete();
				adapter.Update(ds, "PresetHolidays");
			}
			ds.Clear();

			connection.Close();
		}
		#endregion //Holidays

		#region DayOfWeeks
		/// <summary>
		/// Returns the stored weekday presets ordered by DayOfWeek number, or null when the table
		/// is empty. Each row is mapped through FillDayOfWeek, which puts the Name column into
		/// Description.
		/// </summary>
		public CalendarDayCollection GetPresetDayOfWeeks()
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDayCollection dows = null;

			connection = GetConnection();

			sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks " +
				"ORDER BY DayOfWeek";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			if (ds.Tables["PresetDayOfWeeks"].Rows.Count > 0)
			{
				dows = new CalendarDayCollection();
				for (int i=0;i<ds.Tables["PresetDayOfWeeks"].Rows.Count;i++)
				{
					CalendarDay day = new CalendarDay();
					DataRow row = ds.Tables["PresetDayOfWeeks"].Rows[i];

					FillDayOfWeek(day, row);
					dows.Add(day);
				}
			}
			ds.Clear();
		
			connection.Close();

			return dows;
		}
		/// <summary>
		/// The enum's integer value is placed directly into the SQL text, so only rows whose
		/// WorkDayType equals CalendarDayType.WorkDay's number are returned. GetPresetWeekends
		/// below is the same query filtered on Weekend.
		/// </summary>
		public CalendarDayCollection GetPresetWeekdays()
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDayCollection dows = null;

			connection = GetConnection();

			sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks " + 
				"WHERE WorkDayType = " + ((int)CalendarDayType.WorkDay).ToString() +
				" ORDER BY DayOfWeek";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			if (ds.Tables["PresetDayOfWeeks"].Rows.Count > 0)
			{
				dows = new CalendarDayCollection();
				for (int i=0;i<ds.Tables["PresetDayOfWeeks"].Rows.Count;i++)
				{
					CalendarDay day = new CalendarDay();
					DataRow row = ds.Tables["PresetDayOfWeeks"].Rows[i];

					FillDayOfWeek(day, row);
					dows.Add(day);
				}
			}
			ds.Clear();
		
			connection.Close();

			return dows;
		}
		public CalendarDayCollection GetPresetWeekends()
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDayCollection dows = null;

			connection = GetConnection();

			sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks " + 
				"WHERE WorkDayType = " + ((int)CalendarDayType.Weekend).ToString() +
				" ORDER BY DayOfWeek";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			if (ds.Tables["PresetDayOfWeeks"].Rows.Count > 0)
			{
				dows = new CalendarDayCollection();
				for (int i=0;i<ds.Tables["PresetDayOfWeeks"].Rows.Count;i++)
				{
					CalendarDay day = new CalendarDay();
					DataRow row = ds.Tables["PresetDayOfWeeks"].Rows[i];

					FillDayOfWeek(day, row);
					dows.Add(day);
				}
			}
			ds.Clear();
		
			connection.Close();

			return dows;
		}

		/// <summary>
		/// With the integer flag set, this returns a new empty CalendarDay without converting dowID
		/// at all, so a malformed ID does not throw here as it does in the other dispatchers.
		/// </summary>
		public CalendarDay GetPresetDayOfWeek(string dowID)
		{
			if (m_bUseFENMEROSchema)
				return new CalendarDay();
			else
				return GetPresetDayOfWeek(new System.Guid(dowID));
		}

		/// <summary>
		/// There is no empty-GUID shortcut; an ID with no stored row yields null.
		/// </summary>
		private CalendarDay GetPresetDayOfWeek(System.Guid dowID)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDay dow = null;

			connection = GetConnection();

			sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks " + 
				"WHERE DayOfWeekID = '" + dowID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			if (ds.Tables["PresetDayOfWeeks"].Rows.Count > 0)
			{
				dow = new CalendarDay();
				DataRow row = ds.Tables["PresetDayOfWeeks"].Rows[0];

				FillDayOfWeek(dow, row);
			}
			ds.Clear();
		
			connection.Close();

			return dow;
		}

		/// <summary>
		/// This overload is public and ignores the schema flag. It looks the preset up by day
		/// number, which CreatePresetDayOfWeeks stores as 0 for Sunday through 6 for Saturday. A
		/// number with no stored row returns null.
		/// </summary>
		public CalendarDay GetPresetDayOfWeek(int dayOfWeek)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDay dow = null;

			connection = GetConnection();

			sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks " + 
				"WHERE DayOfWeek = '" + dayOfWeek.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			if (ds.Tables["PresetDayOfWeeks"].Rows.Count > 0)
			{
				dow = new CalendarDay();
				DataRow row = ds.Tables["PresetDayOfWeeks"].Rows[0];

				FillDayOfWeek(dow, row);
			}
			ds.Clear();
		
			connection.Close();

			return dow;
		}

		/// <summary>
		/// Saves each element in order, each on its own connection; a null collection is ignored.
		/// </summary>
		public void SavePresetDayOfWeeks(CalendarDayCollection days)
		{
			if (days != null)
			{
				for (int i=0;i<days.Count;i++)
				{
					SavePresetDayOfWeek(days[i]);
				}
			}
		}

		/// <summary>
		/// Matches the stored row by day number, not by ID, and only updates. When no row has that
		/// number, nothing is inserted and the method returns silently. The update also writes
		/// DayOfWeekID from day.ID, which matches the stored value when the object was loaded from
		/// this table.
		/// </summary>
		public void SavePresetDayOfWeek(CalendarDay day)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks " + 
				"WHERE DayOfWeek = '" + day.Day.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			DataRow row;
			if (ds.Tables["PresetDayOfWeeks"].Rows.Count > 0)
			{
				row = ds.Tables["PresetDayOfWeeks"].Rows[0];
				FillPresetDayOfWeeksRow(row, day);

				adapter.Update(ds, "PresetDayOfWeeks");
			}
			ds.Clear();

			connection.Close();
		}

		/// <summary>
		/// Resets the preset table to seven fixed rows in two round trips. The first Update deletes
		/// every existing row. The second inserts Sunday through Saturday with new GUIDs, typing
		/// Sunday and Saturday as Weekend and the other five as WorkDay. Day numbers 0 to 6 follow
		/// System.DayOfWeek's numbering, where Sunday is 0.
		/// </summary>
		public void CreatePresetDayOfWeeks()
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT DayOfWeekID, DayOfWeek, Name, WorkDayType FROM PresetDayOfWeeks ";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "PresetDayOfWeeks");

			// Delete all the Current Records and add in defaults
			for (int i=0; i<ds.Tables["PresetDayOfWeeks"].Rows.Count; i++)
			{
				// Deleting an unchanged row only marks it Deleted and keeps it in Rows, so the
				// index loop visits every row. A row that had only just been added would be
				// removed at once, which would shift the indexes.
				ds.Tables["PresetDayOfWeeks"].Rows[i].Delete();
			}
			// After this Update succeeds, the adapter accepts the changes, which drops the deleted
			// rows from the table. The new rows are therefore added to an empty table.
			adapter.Update(ds, "PresetDayOfWeeks");

			CalendarDay day = new CalendarDay();
			DataRow row;

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 0;
			day.Description = "Sunday";
			day.Type = CalendarDayType.Weekend;
			// NewRow gives a row with the schema produced by the fill. The row joins the table
			// only at Rows.Add, which marks it Added so the later Update inserts it.
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 1;
			day.Description = "Monday";
			day.Type = CalendarDayType.WorkDay;
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 2;
			day.Description = "Tuesday";
			day.Type = CalendarDayType.WorkDay;
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 3;
			day.Description = "Wednesday";
			day.Type = CalendarDayType.WorkDay;
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 4;
			day.Description = "Thursday";
			day.Type = CalendarDayType.WorkDay;
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 5;
			day.Description = "Friday";
			day.Type = CalendarDayType.WorkDay;
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			day = new CalendarDay();
			day.ID = System.Guid.NewGuid().ToString();
			day.Day = 6;
			day.Description = "Saturday";
			day.Type = CalendarDayType.Weekend;
			row = ds.Tables["PresetDayOfWeeks"].NewRow();
			FillPresetDayOfWeeksRow(row, day);
			ds.Tables["PresetDayOfWeeks"].Rows.Add(row);

			// This single Update sends the seven INSERTs generated by the command builder.
			adapter.Update(ds, "PresetDayOfWeeks");
			ds.Clear();

			connection.Close();
		}
		#endregion //DayOfWeeks
		#region Floating Holidays
		/// <summary>
		/// Ordered by month, then week, then weekday, and null when none exist. FillFloatingHoliday
		/// skips DBNull Month, DayOfWeek and Week columns, leaving those properties at their
		/// defaults.
		/// </summary>
		public FloatingHolidayCollection GetPresetFloatingHolidays()
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			FloatingHolidayCollection depts = null;

			connection = GetConnection();

			sql = "SELECT FloatingHolidayID, [Month], DayOfWeek, Week, Description " + 
				"FROM PresetFloatingHolidays " +
				"ORDER BY [Month], Week, DayOfWeek";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetFloatingHolidays");

			if (ds.Tables["PresetFloatingHolidays"].Rows.Count > 0)
			{
				depts = new FloatingHolidayCollection();
				for (int i=0;i<ds.Tables["PresetFloatingHolidays"].Rows.Count;i++)
				{
					FloatingHoliday day = new FloatingHoliday();
					DataRow row = ds.Tables["PresetFloatingHolidays"].Rows[i];

					FillFloatingHoliday(day, row);
					depts.Add(day);
				}
			}
			ds.Clear();
		
			connection.Close();

			return depts;
		}
		public FloatingHoliday GetPresetFloatingHoliday(string doubleingHolidayID)
		{
			if (m_bUseFENMEROSchema)
				return GetPresetFloatingHoliday(Convert.ToInt32(doubleingHolidayID));
			else
				return GetPresetFloatingHoliday(new System.Guid(doubleingHolidayID));
		}

		private FloatingHoliday GetPresetFloatingHoliday(int doubleingHolidayID)
		{
			FloatingHoliday day = new FloatingHoliday();

			return day;
		}

		/// <summary>
		/// There is no empty-GUID shortcut; a missing ID returns null.
		/// </summary>
		private FloatingHoliday GetPresetFloatingHoliday(System.Guid doubleingHolidayID)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			FloatingHoliday day = null;

			connection = GetConnection();

			sql = "SELECT FloatingHolidayID, [Month], DayOfWeek, Week, Description " +  
				"FROM PresetFloatingHolidays " +
				"WHERE FloatingHolidayID = '" + doubleingHolidayID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetFloatingHolidays");

			if (ds.Tables["PresetFloatingHolidays"].Rows.Count > 0)
			{
				day = new FloatingHoliday();
				DataRow row = ds.Tables["PresetFloatingHolidays"].Rows[0];
				FillFloatingHoliday(day, row);
			}
			ds.Clear();
		
			connection.Close();

			return day;
		}

		/// <summary>
		/// This overload is public and not tied to the schema flag. It finds a preset by its rule:
		/// month, weekday number, and the week-of-month enum stored as its integer. If several rows
		/// share the same rule, only the first returned row is mapped.
		/// </summary>
		public FloatingHoliday GetPresetFloatingHoliday(int month, int dayOfWeek, FloatingOfMonth week)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			FloatingHoliday day = null;

			connection = GetConnection();

			sql = "SELECT FloatingHolidayID, [Month], DayOfWeek, Week, Description " +  
				"FROM PresetFloatingHolidays " +
				"WHERE [Month] = " + month.ToString() +
				" AND DayOfWeek = " + dayOfWeek.ToString() +
				" AND Week = " + ((int)week).ToString();

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			ds = new DataSet();
			adapter.Fill(ds, "PresetFloatingHolidays");

			if (ds.Tables["PresetFloatingHolidays"].Rows.Count > 0)
			{
				day = new FloatingHoliday();
				DataRow row = ds.Tables["PresetFloatingHolidays"].Rows[0];
				FillFloatingHoliday(day, row);
			}
			ds.Clear();
		
			connection.Close();

			return day;
		}

		/// <summary>
		/// Saves each floating holiday in turn, each on its own connection; a null collection does
		/// nothing.
		/// </summary>
		public void SavePresetFloatingholidays(FloatingHolidayCollection days)
		{
			if (days != null)
			{
				for (int i=0;i<days.Count;i++)
				{
					SavePresetFloatingHoliday(days[i]);
				}
			}
		}

		/// <summary>
		/// Find-or-insert on day.ID; an ID with no stored row is replaced by a new GUID on the
		/// caller's object before the insert. FillFloatingHolidayRow always writes Month, DayOfWeek
		/// and Week, so on update the object's values replace the stored ones even when they are
		/// defaults.
		/// </summary>
		public void SavePresetFloatingHoliday(FloatingHoliday day)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT FloatingHolidayID, [Month], DayOfWeek, Week, Description " +  
				"FROM PresetFloatingHolidays " +
				"WHERE FloatingHolidayID = @FloatingHolidayID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@FloatingHolidayID", day.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "PresetFloatingHolidays");

			bool insertRow = false;
			DataRow row;
			if (ds.Tables["PresetFloatingHolidays"].Rows.Count > 0)
				row = ds.Tables["PresetFloatingHolidays"].Rows[0];
			else
			{
				insertRow = true;
				day.ID = System.Guid.NewGuid().ToString();
				row = ds.Tables["PresetFloatingHolidays"].NewRow();
			}
			FillFloatingHolidayRow(row, day);
			if (insertRow)
				ds.Tables["PresetFloatingHolidays"].Rows.Add(row);

			adapter.Update(ds, "PresetFloatingHolidays");
			ds.Clear();

			connection.Close();
		}
		/// <summary>
		/// Same mark-then-Update delete as DeletePresetHoliday; when no row matches, nothing
		/// changes.
		/// </summary>
		public void DeletePresetFloatingHoliday(FloatingHoliday day)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			
			sql = "SELECT FloatingHolidayID, [Month], DayOfWeek, Week, Description FROM PresetFloatingHolidays WHERE FloatingHolidayID = @FloatingHolidayID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@FloatingHolidayID", day.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "PresetFloatingHolidays");

			if (ds.Tables["PresetFloatingHolidays"].Rows.Count > 0)
			{
				ds.Tables["PresetFloatingHolidays"].Rows[0].Delete();
				adapter.Update(ds, "PresetFloatingHolidays");
			}
			ds.Clear();

			connection.Close();
		}
		#endregion //Floating Holidays
		#endregion //Public - Presets

		#region Calendar Days
		/// <summary>
		/// Returns the total number of calendar rows written. Company fans out to every branch,
		/// Branch writes directly, and Department or any other level returns 0.
		/// </summary>
		public int ApplyDaysToCalendar(CalendarDayCollection days, string applyToID, AccessLevel level)
		{
			if (level == AccessLevel.Company)
				return ApplyDaysToCompany(days, applyToID);
			else if (level == AccessLevel.Branch)
				return ApplyDaysToBranch(days, applyToID);
			else if (level == AccessLevel.Department)
				return ApplyDaysToDepartment(days, applyToID);
			
			return 0;
		}

		/// <summary>
		/// Sums the per-branch counts. Every branch receives the same day objects, and
		/// ApplyDaysToBranch may rewrite their ID and BranchID, so afterwards those objects reflect
		/// the last branch they were inserted for. A null branch list (a company with no branches
		/// on the GUID path) gives 0.
		/// </summary>
		private int ApplyDaysToCompany(CalendarDayCollection days, string companyID)
		{
			BranchCollection branches = GetBranchesForCompany(companyID);
			int rows = 0;

			if (branches != null)
			{
				for (int i=0; i<branches.Count; i++)
				{
					rows += ApplyDaysToBranch(days, branches[i].ID);
				}
			}

			return rows;
		}
		/// <summary>
		/// A branch ID equal to the empty GUID's text writes nothing. For each day, the branch's
		/// stored row for the same year, month and day is looked up. A found row takes the new
		/// Type, Description and Notes but keeps its own ID, so the save updates it.
		/// </summary>
		private int ApplyDaysToBranch(CalendarDayCollection days, string branchID)
		{
			if (branchID == System.Guid.Empty.ToString())
				return 0;

			int rows = 0;

			if (days != null)
			{
				for (int i=0; i<days.Count; i++)
				{
					CalendarDay day = days[i];
					CalendarDay wdc = GetWorkCalendarDay(branchID, day.Year, day.Month, day.Day);

					if (wdc != null)
					{
						wdc.Type = day.Type;
						wdc.Description = day.Description;
						wdc.Notes = day.Notes;
					}
					else
					{
						// With no stored row, the incoming object itself is reused. Resetting its
						// ID to the empty GUID makes SaveWorkCalendarDay miss on its DayID lookup
						// and insert under a fresh GUID. Without the reset, a day already inserted
						// for an earlier branch would still carry that row's ID, and the save
						// would update the earlier branch's row instead of adding one here.
						wdc = day;
						wdc.ID = System.Guid.Empty.ToString();
						wdc.BranchID = branchID;
					}

					// Adds the affected-row count reported by Update, so the total covers inserts
					// and updates together.
					rows += SaveWorkCalendarDay(wdc);
				}
			}

			return rows;
		}

		private int ApplyDaysToDepartment(CalendarDayCollection days, string departmentID)
		{
			return 0;
		}

		public CalendarDayCollection GetWorkCalendarDays(System.String branchID, 
			System.DateTime startDate, System.DateTime endDate)
		{
			if (m_bUseFENMEROSchema)
				return GetWorkCalendarDays(Convert.ToInt32(branchID), startDate, endDate);
			else
				return GetWorkCalendarDays(new System.Guid(branchID), startDate, endDate);
		}
		private CalendarDayCollection GetWorkCalendarDays(int branchID, System.DateTime startDate, System.DateTime endDate)
		{
			CalendarDayCollection days = new CalendarDayCollection();

			return days;
		}
		/// <summary>
		/// Year, month and day are combined into one number and compared against startDate and
		/// endDate as whole dates.
		/// </summary>
		private CalendarDayCollection GetWorkCalendarDays(System.Guid branchID, 
			System.DateTime startDate, System.DateTime endDate)
		{
			if (branchID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDayCollection days = null;
			connection = GetConnection();

			// Two digits each for month and day keep numeric order equal to calendar order. For
			// year Y, month 2 day 9 gives Y*10000+209, month 10 day 1 gives Y*10000+1001, and any
			// day of year Y+1 is larger than both. Both bounds are inclusive, and the time of day
			// in startDate and endDate plays no part.
			sql = "SELECT DayID, Branch, Century, [Year], [Month], " + 
				"[Day], IsWorkDay, WorkDayType, Description, Notes, FullDate " + 
				"FROM WorkDayCalendar " +
				"WHERE Branch = '" + 
				branchID.ToString() + "' AND ([Year] * 10000 + [Month] * 100 + [Day]) >= @StartDay " + 
				"AND ([Year] * 10000 + [Month] * 100 + [Day]) <= @EndDay " +
				"ORDER BY FullDate";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@StartDay", startDate.Year * 10000 + startDate.Month * 100 + startDate.Day);
			cmd.Parameters.AddWithValue("@EndDay", endDate.Year * 10000 + endDate.Month * 100 + endDate.Day);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "WorkDayCalendar");

			// Returns null, not an empty collection, when the branch has no days in the range.
			// GetShiftInstancesForBranch and SaveShiftInstancesForBranch both check for null.
			if (ds.Tables["WorkDayCalendar"].Rows.Count > 0)
			{
				days = new CalendarDayCollection();
				for (int i=0;i<ds.Tables["WorkDayCalendar"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["WorkDayCalendar"].Rows[i];

					CalendarDay day = new CalendarDay();
					FillCalendarDay(day, row, false);
					days.Add(day);
				}

			}
			ds.Clear();
		
			connection.Close();

			return days;
		}

		public CalendarDay GetWorkCalendarDay(string dayID)
		{
			if (m_bUseFENMEROSchema)
				return GetWorkCalendarDay(Convert.ToInt32(dayID));
			else
				return GetWorkCalendarDay(new System.Guid(dayID));
		}
		private CalendarDay GetWorkCalendarDay(int dayID)
		{
			CalendarDay day = new CalendarDay();

			return day;
		}
		/// <summary>
		/// Looks a day up by its own key. Calendar mode in FillCalendarDay also sets Year and
		/// BranchID, which IsShiftInstanceOverlapping uses to find the neighbouring days.
		/// </summary>
		private CalendarDay GetWorkCalendarDay(System.Guid dayID)
		{
			if (dayID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDay day = null;

			connection = GetConnection();

			sql = "SELECT DayID, Branch, Century, [Year], [Month], " + 
				"[Day], IsWorkDay, WorkDayType, Description, Notes, FullDate " + 
				"FROM WorkDayCalendar " +
				"WHERE DayID = '" + 
				dayID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "WorkDayCalendar");

			if (ds.Tables["WorkDayCalendar"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["WorkDayCalendar"].Rows[0];
				day = new CalendarDay();
				FillCalendarDay(day, row, false);
			}
			connection.Close();

			return day;
		}

		/// <summary>
		/// These convenience overloads drop the DateTime's time part and default to not loading
		/// shifts.
		/// </summary>
		public CalendarDay GetWorkCalendarDay(string branchID, 
			System.DateTime date)
		{
			return GetWorkCalendarDay(branchID, date, false);
		}
		public CalendarDay GetWorkCalendarDay(string branchID, 
			System.DateTime date, bool includeShift)
		{
			return GetWorkCalendarDay(branchID, date.Year, date.Month, 
				date.Day, includeShift);
		}
		public CalendarDay GetWorkCalendarDay(string branchID, 
            int year, int month, int day)
		{
			return GetWorkCalendarDay(branchID, year, month, day, false);
		}
		public CalendarDay GetWorkCalendarDay(string branchID, 
			int year, int month, int day, bool includeShift)
		{
			if (m_bUseFENMEROSchema)
				return GetWorkCalendarDay(Convert.ToInt32(branchID), 
					year, month, day, includeShift);
			else
				return GetWorkCalendarDay(new System.Guid(branchID), 
					year, month, day, includeShift);
		}
		private CalendarDay GetWorkCalendarDay(int branchID, 
			int year, int month, int day, bool includeShift)
		{
			CalendarDay dayRow = new CalendarDay();

			return dayRow;
		}
		/// <summary>
		/// Returns the first row for the branch and date, or null. With includeShift set, a second
		/// query loads the day's shift instances through the string overload of GetShiftInstances,
		/// which leaves Shifts null when the day has none.
		/// </summary>
		private CalendarDay GetWorkCalendarDay(System.Guid branchID, 
			int year, int month, int day, bool includeShift)
		{
			if (branchID == System.Guid.Empty)
				return null;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			CalendarDay dayRow = null;

			connection = GetConnection();

			sql = "SELECT DayID, Branch, Century, [Year], [Month], " + 
				"[Day], IsWorkDay, WorkDayType, Description, Notes, FullDate " + 
				"FROM WorkDayCalendar " +
				"WHERE Branch = '" + 
				branchID.ToString() + "' AND [Year] = " + 
				year.ToString() + " AND [Month] = " + 
				month.ToString() + " AND [Day] = " + 
				day.ToString();

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "WorkDayCalendar");

			if (ds.Tables["WorkDayCalendar"].Rows.Count > 0)
			{
				DataRow row = ds.Tables["WorkDayCalendar"].Rows[0];
				dayRow = new CalendarDay();
				FillCalendarDay(dayRow, row, false);

				if (includeShift)
					dayRow.Shifts = GetShiftInstances(dayRow.ID);
			}
			connection.Close();

			return dayRow;
		}

		/// <summary>
		/// Returns the sum of the per-day affected-row counts; null input returns 0.
		/// </summary>
		public int SaveWorkCalendarDays(CalendarDayCollection days)
		{
			int rows = 0;

			if (days != null)
			{
				for (int i=0; i<days.Count; i++)
				{
					rows += SaveWorkCalendarDay(days[i]);
				}
			}

			return rows;
		}
		/// <summary>
		/// The connection is closed in a finally block, so it is released even when the fill, the
		/// DateTime construction inside FillWorkDayCalendarRow or the Update throws; the exception
		/// still reaches the caller. The return value is the count reported by adapter.Update.
		/// </summary>
		public int SaveWorkCalendarDay(CalendarDay day)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			int rows = 0;

			connection = GetConnection();
			try
			{

			sql = "SELECT DayID, Branch, Century, [Year], [Month], " + 
				"[Day], IsWorkDay, WorkDayType, Description, Notes, FullDate " + 
				"FROM WorkDayCalendar " +
				"WHERE DayID = @DayID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@DayID", day.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "WorkDayCalendar");
			DataRow row;
			bool insertRow = false;

			if (ds.Tables["WorkDayCalendar"].Rows.Count > 0)
				row = ds.Tables["WorkDayCalendar"].Rows[0];
			else
			{
				// A day whose ID has no stored row gets a fresh GUID on the caller's object and is
				// inserted.
				row = ds.Tables["WorkDayCalendar"].NewRow();
				day.ID = System.Guid.NewGuid().ToString();
				insertRow = true;
			}
			FillWorkDayCalendarRow(row, day, false);
			if (insertRow)
				ds.Tables["WorkDayCalendar"].Rows.Add(row);

			rows = adapter.Update(ds, "WorkDayCalendar");
			ds.Clear();
			}
			finally
			{
				connection.Close();
			}

			return rows;
		}
		#endregion //Calendar Days

		#region Public - Shift
		/// <summary>
		/// Each owner wrapper returns null for a null owner and otherwise loads that owner's shift
		/// templates at the matching level.
		/// </summary>
		public ShiftCollection GetCompanyShifts(Company company)
		{
			if (company == null)
				return null;

			return GetShifts(company.ID, AccessLevel.Company);
		}
		public ShiftCollection GetBranchShifts(Branch branch)
		{
			if (branch == null)
				return null;

			return GetShifts(branch.ID, AccessLevel.Branch);
		}
		public ShiftCollection GetDepartmentShifts(Department department)
		{
			if (department == null)
				return null;

			return GetShifts(department.ID, AccessLevel.Department);
		}

		public ShiftCollection GetShifts(System.String ownerID, AccessLevel type)
		{
			if (m_bUseFENMEROSchema)
				return GetShifts(Convert.ToInt32(ownerID), type);
			else
				return GetShifts(new System.Guid(ownerID), type);
		}
		private ShiftCollection GetShifts(int ownerID, AccessLevel type)
		{
			ShiftCollection shifts = new ShiftCollection();

			return shifts;
		}
		/// <summary>
		/// Builds the statement from two switches on the level. Company reads CSID and CompanyID
		/// from CompanyShift, Branch reads BSID and BranchID from BranchShift, and Department reads
		/// DSID and DepartmentID from DepartmentShift. A level outside these three adds neither the
		/// key columns nor a FROM clause, and the server rejects the statement at Fill. Results are
		/// ordered by start hour then minute, and null means the owner has no templates.
		/// </summary>
		private ShiftCollection GetShifts(System.Guid ownerID, AccessLevel type)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			ShiftCollection shifts = null;

			connection = GetConnection();

			sql = "SELECT ";

			switch (type)
			{
				case AccessLevel.Company:
					sql += "CSID, CompanyID, ";
					break;
				case AccessLevel.Branch:
					sql += "BSID, BranchID, ";
					break;
				case AccessLevel.Department:
					sql += "DSID, DepartmentID, ";
					break;
			}
			sql += "StartHour, StartMinute, Duration, Description ";

			switch (type)
			{
				case AccessLevel.Company:
					sql += "FROM CompanyShift WHERE CompanyID = '" + ownerID.ToString() + "'";
					break;
				case AccessLevel.Branch:
					sql += "FROM BranchShift WHERE BranchID = '" + ownerID.ToString() + "'";
					break;
				case AccessLevel.Department:
					sql += "FROM DepartmentShift WHERE DepartmentID = '" + ownerID.ToString() + "'";
					break;
			}

			sql += " ORDER BY StartHour, StartMinute";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Shift");

			if (ds.Tables["Shift"].Rows.Count > 0)
			{
				shifts = new ShiftCollection();

				for (int i=0;i<ds.Tables["Shift"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["Shift"].Rows[i];

					Shift shift = new Shift();

					// The level is passed on so that FillShift reads the level-specific key and
					// owner columns and sets ShiftOwnerType.
					FillShift(shift, row, type);
					shifts.Add(shift);
				}
			}
			ds.Clear();
		
			connection.Close();

			return shifts;
		}

		/// <summary>
		/// Saves each shift template in order; a null collection is ignored.
		/// </summary>
		public void SaveShifts(ShiftCollection shifts)
		{
			if (shifts != null)
			{
				for (int i=0;i<shifts.Count; i++)
				{
					SaveShift(shifts[i]);
				}
			}
		}

		/// <summary>
		/// Picks the table and key column from shift.ShiftOwnerType, using the same mapping as
		/// GetShifts. It then does the usual find-or-insert on shift.ID, replacing an unmatched ID
		/// with a new GUID before FillShiftRow writes it into the level's key column.
		/// </summary>
		public void SaveShift(Shift shift)
		{
			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT ";

			switch (shift.ShiftOwnerType)
			{
				case AccessLevel.Company:
					sql += "CSID, CompanyID, ";
					break;
				case AccessLevel.Branch:
					sql += "BSID, BranchID, ";
					break;
				case AccessLevel.Department:
					sql += "DSID, DepartmentID, ";
					break;
			}
			sql += "StartHour, StartMinute, Duration, Description ";

			switch (shift.ShiftOwnerType)
			{
				case AccessLevel.Company:
					sql += "FROM CompanyShift WHERE CSID = @ID";
					break;
				case AccessLevel.Branch:
					sql += "FROM BranchShift WHERE BSID = @ID";
					break;
				case AccessLevel.Department:
					sql += "FROM DepartmentShift WHERE DSID = @ID";
					break;
			}

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@ID", shift.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Shift");

			bool insertRow = false;
			DataRow row;
			if (ds.Tables["Shift"].Rows.Count > 0)
				row = ds.Tables["Shift"].Rows[0];
			else
			{
				insertRow = true;
				shift.ID = System.Guid.NewGuid().ToString();
				row = ds.Tables["Shift"].NewRow();
			}
			FillShiftRow(row, shift);
			if (insertRow)
				ds.Tables["Shift"].Rows.Add(row);

			adapter.Update(ds, "Shift");
			ds.Clear();

			connection.Close();
		}

		/// <summary>
		/// Removes at most one template row, the one whose level key equals shift.ID. A null shift
		/// returns without opening a connection.
		/// </summary>
		public void DeleteShift(Shift shift)
		{
			if (shift == null)
				return;

			SqlConnection connection = GetConnection();
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql = "SELECT ";

			switch (shift.ShiftOwnerType)
			{
				case AccessLevel.Company:
					sql += "CSID, CompanyID, ";
					break;
				case AccessLevel.Branch:
					sql += "BSID, BranchID, ";
					break;
				case AccessLevel.Department:
					sql += "DSID, DepartmentID, ";
					break;
			}
			sql += "StartHour, StartMinute, Duration, Description ";

			switch (shift.ShiftOwnerType)
			{
				case AccessLevel.Company:
					sql += "FROM CompanyShift WHERE CSID = @ID";
					break;
				case AccessLevel.Branch:
					sql += "FROM BranchShift WHERE BSID = @ID";
					break;
				case AccessLevel.Department:
					sql += "FROM DepartmentShift WHERE DSID = @ID";
					break;
			}

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@ID", shift.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "Shift");

			if (ds.Tables["Shift"].Rows.Count > 0)
			{
				ds.Tables["Shift"].Rows[0].Delete();
				adapter.Update(ds, "Shift");
			}
			ds.Clear();

			connection.Close();
		}
		#endregion //Public - Shift

		#region Public - ShiftInstances
		public ShiftCollection GetShiftInstances(System.String dayID)
		{	
			if (m_bUseFENMEROSchema)
				return GetShiftInstances(Convert.ToInt32(dayID));
			else
				return GetShiftInstances(new System.Guid(dayID));
		}
		private ShiftCollection GetShiftInstances(int dayID)
		{	
			ShiftCollection shifts = new ShiftCollection();

			return shifts;
		}
		/// <summary>
		/// Returns all shift instances stored for one calendar day, earliest start first, or null
		/// when there are none. There is no empty-GUID shortcut.
		/// </summary>
		private ShiftCollection GetShiftInstances(System.Guid dayID)
		{	
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			ShiftCollection shifts = null;

			connection = GetConnection();

			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE DayID = '" + dayID.ToString() + 
				"' ORDER BY StartHour, StartMinute";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				shifts = new ShiftCollection();

				for (int i=0;i<ds.Tables["ShiftInstance"].Rows.Count;i++)
				{
					DataRow row = ds.Tables["ShiftInstance"].Rows[i];
					Shift shift = new Shift();

					FillShift(shift, row);
					shifts.Add(shift);
				}
			}
			ds.Clear();
		
			connection.Close();

			return shifts;
		}
		/// <summary>
		/// Always returns a collection, empty rather than null when the branch has no days in the
		/// range or no instances. It runs one query for the days and one per day for that day's
		/// instances. branch must not be null, since branch.ID is read before any check.
		/// </summary>
		public ShiftCollection GetShiftInstancesForBranch(Branch branch, DateTime start, DateTime end)
		{
			ShiftCollection shifts = new ShiftCollection();
			CalendarDayCollection days = GetWorkCalendarDays(branch.ID, 
				start, end);

			if (days == null)
				return shifts;

			for (int i=0; i < days.Count; i++)
			{
				ShiftCollection dayShifts = GetShiftInstances(days[i].ID);

				if (dayShifts != null)
					shifts.AddRange(dayShifts);
			}
			return shifts;
		}

		public Shift GetShiftInstance(System.String SIID)
		{
			if (m_bUseFENMEROSchema)
				return GetShiftInstance(Convert.ToInt32(SIID));
			else
				return GetShiftInstance(new System.Guid(SIID));
		}
		private Shift GetShiftInstance(int SIID)
		{
			Shift shift = new Shift();

			return shift;
		}
		/// <summary>
		/// A single lookup by the instance key; returns null when absent.
		/// </summary>
		private Shift GetShiftInstance(System.Guid SIID)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Shift shift = null;

			connection = GetConnection();

			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE SIID = '" + SIID.ToString() + 
				"' ORDER BY StartHour, StartMinute";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				shift = new Shift();
				DataRow row = ds.Tables["ShiftInstance"].Rows[0];
				FillShift(shift, row);
			}
			ds.Clear();
		
			connection.Close();

			return shift;
		}
		public Shift GetShiftInstance(System.String dayID, 
            System.String ownerShiftID)
		{	
			if (m_bUseFENMEROSchema)
				return GetShiftInstance(Convert.ToInt32(dayID), 
                    Convert.ToInt32(ownerShiftID));
			else
				return GetShiftInstance(new System.Guid(dayID), 
					new System.Guid(ownerShiftID));
		}
		private Shift GetShiftInstance(int dayID, int ownerShiftID)
		{	
			Shift shift = new Shift();

			return shift;
		}
		/// <summary>
		/// Finds the instance a given ShiftID produced on a given day by matching DayID and
		/// ShiftID. Only the first row is mapped, and null means no instance with that ShiftID
		/// exists for the day.
		/// </summary>
		private Shift GetShiftInstance(System.Guid dayID, 
            System.Guid ownerShiftID)
		{	
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			Shift shift = null;

			connection = GetConnection();

			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE DayID = '" + dayID.ToString() + 
				"' AND ShiftID = '" + ownerShiftID.ToString() + "' ORDER BY StartHour, StartMinute";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				shift = new Shift();
				DataRow row = ds.Tables["ShiftInstance"].Rows[0];
				FillShift(shift, row);
			}
			ds.Clear();
		
			connection.Close();

			return shift;
		}

		/// <summary>
		/// Applies every shift in the collection to every calendar day of the branch in the range,
		/// so 5 days and 2 shifts make 10 save attempts. Each attempt counts as an insert, an
		/// update or neither; neither covers overlaps and saves that changed no row. The ref
		/// counters are reset only after the null checks, so a null branch or collection returns 0
		/// and leaves them as the caller passed them.
		/// </summary>
		public int SaveShiftInstancesForBranch(Branch branch, DateTime start, 
			DateTime end, ShiftCollection shifts, ref int updates, ref int inserts)
		{
			if (branch == null || shifts == null)
				return 0;

            CalendarDayCollection days = GetWorkCalendarDays(branch.ID, 
				start, end);
			inserts = 0;
			updates = 0;

			if (days != null)
			{
				for (int i=0; i < days.Count; i++)
				{
					CalendarDay day = days[i];

					for (int j=0; j < shifts.Count; j++)
					{
						Shift shift = shifts[j];
						// The caller's Shift objects are changed here. CalendarDayID is set to the
						// current day, and SaveShiftInstance also sets shift.ID. After the loops,
						// each shift holds the last day's ID and the ID of its most recently saved
						// instance.
						shift.CalendarDayID = day.ID;
						DBUpdateType ret = SaveShiftInstance(shift);
						if (ret == DBUpdateType.Insert)
							inserts++;
						else if (ret == DBUpdateType.Update)
							updates++;
					}
				}
			}
			return inserts+updates;
		}

		/// <summary>
		/// Saves each instance by its own ID through SaveShiftInstance2 and tallies the outcome.
		/// The counters are reset first, even when shifts is null, and the return value is their
		/// sum.
		/// </summary>
		public int SaveShiftInstances(ShiftCollection shifts, ref int updates, ref int inserts)
		{
			inserts = 0;
			updates = 0;

			if (shifts != null)
			{
				for (int i=0; i < shifts.Count; i++)
				{
					DBUpdateType ret = SaveShiftInstance2(shifts[i]);
					if (ret == DBUpdateType.Update)
						updates++;
					else if (ret == DBUpdateType.Insert)
						inserts++;

				}
			}
			return updates + inserts;
		}

		/// <summary>
		/// First check to see if the ShiftInstance to be saved overlaps existing 
		/// shiftInstances found in the database for the same day.  If it validates
		/// (ie. does NOT overlap) Insert a new record or Update the existing dbrecord
		/// with the same day, owner and owner shift.
		/// </summary>
		/// <param name="shift"></param>
		/// <returns></returns>
		public DBUpdateType SaveShiftInstance(Shift shift)
		{
			// First check if the ShiftInstance Overlaps an existing Shift
			if (IsShiftInstanceOverlapping( shift ) )
				return DBUpdateType.None;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			DBUpdateType updateType = DBUpdateType.None;
			
			connection = GetConnection();

			// The lookup key is the day, owner, owner type and ShiftID, not SIID. Re-applying a
			// template to a day therefore updates the existing instance instead of adding a
			// duplicate. The owner type enum is inlined into the SQL as its integer.
			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE DayID = @DayID" + 
				" AND ShiftOwnerID = @ShiftOwnerID" + 
				" AND ShiftOwnerType = " + Convert.ToInt32(shift.ShiftOwnerType).ToString() + 
				" AND ShiftID = @ShiftID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@DayID", shift.CalendarDayID);
			cmd.Parameters.AddWithValue("@ShiftOwnerID", shift.ShiftOwnerID);
			cmd.Parameters.AddWithValue("@ShiftID", shift.OwnerShiftID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			bool insertRow = false;
			DataRow row;
			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				row = ds.Tables["ShiftInstance"].Rows[0];
				updateType = DBUpdateType.Update;
				// Taking the stored SIID means FillShiftInstanceRow writes the same key value back
				// into the row being updated.
				shift.ID = Convert.ToString(row["SIID"]);
			}
			else
			{
				insertRow = true;
				shift.ID = System.Guid.NewGuid().ToString();
				row = ds.Tables["ShiftInstance"].NewRow();
				updateType = DBUpdateType.Insert;
			}
			FillShiftInstanceRow(row, shift);
			if (insertRow)
				ds.Tables["ShiftInstance"].Rows.Add(row);

			int ret = adapter.Update(ds, "ShiftInstance");
			ds.Clear();
		
			connection.Close();

			if (ret == 0)
				return DBUpdateType.None;

			return updateType;
		}

		/// <summary>
		/// First check to see if the ShiftInstance to be saved overlaps existing 
		/// shiftInstances found in the database for the same day.  If it validates
		/// (ie. does NOT overlap) Insert a new record or Update and existing dbrecord.
		/// </summary>
		/// <param name="shift"></param>
		/// <returns></returns>
		public DBUpdateType SaveShiftInstance2(Shift shift)
		{
			if (IsShiftInstanceOverlapping( shift ) )
				return DBUpdateType.None;

			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			DBUpdateType updateType = DBUpdateType.None;
			
			connection = GetConnection();

			// Keyed only on SIID. An instance whose ID has no stored row is inserted under a new
			// GUID written back to the caller's object, whatever day or ShiftID it names.
			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE SIID = @SIID";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@SIID", shift.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			bool insertRow = false;
			DataRow row;
			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				row = ds.Tables["ShiftInstance"].Rows[0];
				updateType = DBUpdateType.Update;
			}
			else
			{
				insertRow = true;
				shift.ID = System.Guid.NewGuid().ToString();
				row = ds.Tables["ShiftInstance"].NewRow();
				updateType = DBUpdateType.Insert;
			}
			FillShiftInstanceRow(row, shift);
			if (insertRow)
				ds.Tables["ShiftInstance"].Rows.Add(row);

			int ret = adapter.Update(ds, "ShiftInstance");
			ds.Clear();
		
			connection.Close();

			if (ret == 0)
				return DBUpdateType.None;

			return updateType;
		}

		/// <summary>
		/// Reports Delete only when Update says exactly one row was removed. A missing ID returns
		/// None without calling Update.
		/// </summary>
		public DBUpdateType DeleteShiftInstance(Shift shift)
		{
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			DBUpdateType updateType = DBUpdateType.None;
			
			connection = GetConnection();

			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE SIID = @SIID";
					
			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@SIID", shift.ID);
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				ds.Tables["ShiftInstance"].Rows[0].Delete();
				int ret = adapter.Update(ds, "ShiftInstance");

				if (ret == 1)
					updateType = DBUpdateType.Delete;
			}
			ds.Clear();
		
			connection.Close();

			return updateType;
		}
		private int DeleteRelatedShiftInstances(System.String ShiftOwnerID, AccessLevel ShiftOwnerType, System.String OwnerShiftID)
		{	
			if (m_bUseFENMEROSchema)
				return DeleteRelatedShiftInstances(Convert.ToInt32(ShiftOwnerID),
					ShiftOwnerType, 
					Convert.ToInt32(OwnerShiftID));
			else
				return DeleteRelatedShiftInstances(new System.Guid(ShiftOwnerID),
					ShiftOwnerType, 
					new System.Guid(OwnerShiftID));
		}
		private int DeleteRelatedShiftInstances(int ShiftOwnerID, AccessLevel ShiftOwnerType, int OwnerShiftID)
		{	
			int rows = 0;			
			return rows;
		}
		/// <summary>
		/// Removes every instance with this owner, owner type and ShiftID, across all days. Update
		/// runs even when nothing was marked, and then sends no command and returns 0; otherwise it
		/// returns the number of rows deleted.
		/// </summary>
		private int DeleteRelatedShiftInstances(System.Guid ShiftOwnerID, AccessLevel ShiftOwnerType, System.Guid OwnerShiftID)
		{	
			SqlConnection connection;
			SqlDataAdapter adapter;
			SqlCommand cmd;
			DataSet ds;
			string sql;
			int rows = 0;
			int i;
			
			connection = GetConnection();

			sql = "SELECT SIID, ShiftOwnerID, ShiftOwnerType, DayID, StartHour, StartMinute, " +
				"Duration, Description, ShiftID " + 
				"FROM ShiftInstance WHERE ShiftOwnerID = '" + ShiftOwnerID.ToString() + 
				"' AND ShiftOwnerType = " + Convert.ToInt32(ShiftOwnerType).ToString() + 
				" AND ShiftID = '" + OwnerShiftID.ToString() + "'";

			cmd = new SqlCommand(sql, connection);
			cmd.CommandType = CommandType.Text;
			adapter = new SqlDataAdapter(cmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(adapter);
			ds = new DataSet();
			adapter.Fill(ds, "ShiftInstance");

			if (ds.Tables["ShiftInstance"].Rows.Count > 0)
			{
				for (i=0; i < ds.Tables["ShiftInstance"].Rows.Count; i++)
				{
					ds.Tables["ShiftInstance"].Rows[i].Delete();
				}
			}
			rows = adapter.Update(ds, "ShiftInstance");

			ds.Clear();

			connection.Close();

			return rows;
		}

		/// <summary>
		/// Treats each shift as an interval from its start to start plus Duration hours, placed on
		/// its calendar day, or on today's date when it has no day. It reports overlap unless one
		/// interval ends at or before the other starts. Two early exits return false: equal
		/// non-empty IDs, or the same non-empty day with the same non-empty OwnerShiftID. The
		/// second exit keeps a re-save onto a day from colliding with its own stored instance.
		/// </summary>
		public bool IsShiftOverlapping(Shift shift1, Shift shift2)
		{
			if (shift1.ID == shift2.ID && shift1.ID != System.Guid.Empty.ToString())
				return false;

			if (shift1.CalendarDayID == shift2.CalendarDayID &&
				shift1.CalendarDayID != System.Guid.Empty.ToString() &&
				shift1.OwnerShiftID == shift2.OwnerShiftID &&
				shift1.OwnerShiftID != System.Guid.Empty.ToString())
				return false;

			// Old end time
			int hrs = (int)shift1.Duration;
			// Duration is in hours, and its fraction becomes minutes by truncation. Start 22:30
			// with Duration 3.75 gives hrs 3 and 45 minutes, so newh is 25 and newm is 75. The
			// minute carry gives 15 and 26, and the hour wrap gives 2 with a day offset of 1, so
			// the shift ends at 02:15 the next day.
			double min = shift1.Duration - hrs;
            int newh = (int)shift1.StartHour + hrs;
			int newm = (int)shift1.StartMinute + (int)(min*60);
			int newdayoffset = 0;
			if (newm >= 60)
			{
				newm = newm - 60;
				newh++;
			}
			// The minute sum is at most 118, so one carry suffices there. Only one 24-hour wrap is
			// applied, though: a start hour plus duration totalling 48 or more leaves newh at 24
			// or above, and the DateTime constructor below throws ArgumentOutOfRangeException.
			if (newh >= 24)
			{
				newh = newh - 24;
				newdayoffset++;
			}

			DateTime now, end;
			if (shift1.CalendarDayID != System.Guid.Empty.ToString())
			{
				// A non-empty day ID costs a database lookup on every call. If that day no longer
				// exists, the lookup returns null and reading its Year throws.
				CalendarDay calendarDay = this.GetWorkCalendarDay(shift1.CalendarDayID);
				now = new DateTime(calendarDay.Year, calendarDay.Month, calendarDay.Day, 
					(int)shift1.StartHour, (int)shift1.StartMinute, 0, 0);
				end = new DateTime(calendarDay.Year, calendarDay.Month, calendarDay.Day, 
					newh, newm, 0, 0).AddDays(newdayoffset);
			}
			else
			{
				// Without a day, the shift is placed on today's date, so two shifts without days
				// are compared by time of day only.
				now = new DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 
					(int)shift1.StartHour, (int)shift1.StartMinute, 0, 0);
				end = new DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 
					newh, newm, 0, 0).AddDays(newdayoffset);
			}

			// New end time
			int hrs2 = (int)shift2.Duration;
			double min2 = shift2.Duration - hrs2;
			int newh2 = (int)shift2.StartHour + hrs2;
			int newm2 = (int)shift2.StartMinute + (int)(min2*60);
			int newdayoffset2 = 0;
			if (newm2 >= 60)
			{
				newm2 = newm2 - 60;
				newh2++;
			}
			if (newh2 >= 24)
			{
				newh2 = newh2 - 24;
				newdayoffset2++;
			}

			DateTime now2, end2;
			if (shift2.CalendarDayID != System.Guid.Empty.ToString())
			{
				CalendarDay calendarDay2 = this.GetWorkCalendarDay(shift2.CalendarDayID);
				now2 = new DateTime(calendarDay2.Year, calendarDay2.Month, calendarDay2.Day, 
					(int)shift2.StartHour, (int)shift2.StartMinute, 0, 0);
				end2 = new DateTime(calendarDay2.Year, calendarDay2.Month, calendarDay2.Day, 
					newh2, newm2, 0, 0).AddDays(newdayoffset2);
			}
			else
			{
				now2 = new DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 
					(int)shift2.StartHour, (int)shift2.StartMinute, 0, 0);
				end2 = new DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day, 
					newh2, newm2, 0, 0).AddDays(newdayoffset2);
			}

			// Strict comparisons mean touching intervals do not overlap. For 08:00 to 16:00 and
			// 16:00 to 20:00, the first end equals the second start, so the result is false. Equal
			// starts always count as overlap, even for zero-length shifts.
			if (now.CompareTo(now2) < 0)
			{
				if (end.CompareTo(now2) > 0)
					return true;
				else
					return false;
			}
			else if (now2.CompareTo(now) < 0)
			{
				if (end2.CompareTo(now) > 0)
					return true;
				else
					return false;
			}
			else
				return true;
		}
		/// <summary>
		/// Collects the stored instances of the shift's own day and of the same branch's previous
		/// and next days, then tests the shift against each, stopping at the first hit. The
		/// neighbouring days matter because an interval can cross midnight: a late shift yesterday
		/// may run into today, and this shift may run into tomorrow. If the shift's own day cannot
		/// be found, no overlap is reported and the save goes ahead.
		/// </summary>
		private bool IsShiftInstanceOverlapping(Shift shift)
		{
			bool overlap = false;

			CalendarDay todaysCalendarDay = null;
			CalendarDay yesterdaysCalendarDay = null;
			CalendarDay tomorrowsCalendarDay = null;


			ShiftCollection todaysShifts = null;
			ShiftCollection yesterdaysShifts = null;
			ShiftCollection tomorrowsShifts = null;
			
			// First get current day of instance to be saved
			// then examine all shifts of that day for potential 
			// intesection with shift to be saved.
			todaysCalendarDay = this.GetWorkCalendarDay(shift.CalendarDayID);
			if (todaysCalendarDay == null)
				return overlap;
			
			DateTime today = new DateTime(todaysCalendarDay.Year, 
				todaysCalendarDay.Month, todaysCalendarDay.Day);

			DateTime yesterday = today.AddDays( -1 );
			// Neighbouring days are found by date within the same branch; a neighbour day that
			// does not exist contributes no shifts.
			yesterdaysCalendarDay = 
				this.GetWorkCalendarDay( todaysCalendarDay.BranchID, yesterday );
			
			DateTime tomorrow = today.AddDays( 1 );
			tomorrowsCalendarDay = 
				this.GetWorkCalendarDay( todaysCalendarDay.BranchID, tomorrow );

			// Insure they are all valid
			if ( yesterdaysCalendarDay != null )
				yesterdaysShifts = this.GetShiftInstances( yesterdaysCalendarDay.ID );

			if ( todaysCalendarDay != null )
				todaysShifts = this.GetShiftInstances( todaysCalendarDay.ID );

			if ( tomorrowsCalendarDay != null )
				tomorrowsShifts = this.GetShiftInstances( tomorrowsCalendarDay.ID );

			// Each comparison may look up both shifts' days again inside IsShiftOverlapping, so
			// the cost grows with the number of stored instances on the three days.
			if ( yesterdaysShifts != null )
			{
				for (int i=0; i<yesterdaysShifts.Count; i++)
				{
					if (this.IsShiftOverlapping( shift, yesterdaysShifts[i] ))
					{
						overlap = true;
						break;
					}
				}
			}

			if (overlap == false)
			{
				if (todaysShifts != null)
				{
					for(int i=0; i<todaysShifts.Count; i++)
					{
						if (this.IsShiftOverlapping( shift, todaysShifts[i] ) )
						{
							overlap = true;
							break;
						}
					}
				}
			}

			if (overlap == false)
			{
				if (tomorrowsShifts != null)
				{
					for(int i=0; i<tomorrowsShifts.Count; i++)
					{
						if (this.IsShiftOverlapping( shift, tomorrowsShifts[i] ) )
						{
							overlap = true;
							break;
						}
					}
				}
			}

			return overlap;
		}
		#endregion //Public - ShiftInstances

		#region Private - Connection

		/// <summary>
		/// Opens a new SqlConnection from the current connection string on every call and hands it
		/// to the caller, who is responsible for closing it. An unreachable server or an invalid
		/// string throws from Open before any query runs.
		/// </summary>
		private SqlConnection GetConnection()
		{
			SqlConnection cnn;

			cnn = new SqlConnection(m_sConnectionString);
			cnn.Open();

			return cnn;
		}
		#endregion //Private : Connection

		#region Private - Filling Business Objects
		#region Branches and Companys - Initializing
		/// <summary>
		/// CompanyID is always read; Name is read only when not DBNull, so a null name leaves
		/// company.Name at its default.
		/// </summary>
		private void FillCompany(Company company, DataRow row)
		{
			company.ID = Convert.ToString(row["CompanyID"]);
			if (!row.IsNull("Name")) 
				company.Name = Convert.ToString(row["Name"]);
		}
		/// <summary>
		/// A null Name is skipped, so on update the stored name stays as it was.
		/// </summary>
		private void FillCompanyRow(DataRow row, Company company)
		{
			row["CompanyID"] = company.ID;
			if (company.Name != null)
				row["Name"] = company.Name;
		}

		/// <summary>
		/// Every column except BranchID is optional, and DBNull leaves the property untouched.
		/// CountryID is read as Int32 and IsActive as Boolean, so the stored values must convert to
		/// those types.
		/// </summary>
		private void FillBranch(Branch branch, DataRow row)
		{
			branch.ID = Convert.ToString(row["BranchID"]);
			if (!row.IsNull("Name")) 
				branch.Name = Convert.ToString(row["Name"]); 
			if (!row.IsNull("Address1")) 
				branch.Address1 = Convert.ToString(row["Address1"]); 
			if (!row.IsNull("Address2")) 
				branch.Address2 = Convert.ToString(row["Address2"]); 
			if (!row.IsNull("City")) 
				branch.City = Convert.ToString(row["City"]); 
			if (!row.IsNull("State")) 
				branch.State = Convert.ToString(row["State"]); 
			if (!row.IsNull("Zip")) 
				branch.ZipCode = Convert.ToString(row["Zip"]); 
			if (!row.IsNull("CountryID")) 
				branch.CountryID = Convert.ToInt32(row["CountryID"]); 
			if (!row.IsNull("Phone")) 
				branch.Phone = Convert.ToString(row["Phone"]); 
			if (!row.IsNull("Fax")) 
				branch.Fax = Convert.ToString(row["Fax"]); 
			if (!row.IsNull("Email")) 
				branch.Email = Convert.ToString(row["Email"]); 
			if (!row.IsNull("IsActive")) 
				branch.IsActive = Convert.ToBoolean(row["IsActive"]); 
			if (!row.IsNull("CompanyID")) 
				branch.CompanyID = Convert.ToString(row["CompanyID"]); 
		}
		/// <summary>
		/// Null strings and a CountryID of -1 count as not set and leave their columns unchanged.
		/// IsActive is always written, as 1 or 0. CompanyID is written only when it differs from
		/// the empty GUID's text, so a branch with no company keeps whatever value the row already
		/// held.
		/// </summary>
		private void FillBranchRow(DataRow row, Branch branch)
		{
			row["BranchID"] = branch.ID;
			if (branch.Name != null) 
				row["Name"] = branch.Name;
			if (branch.Address1 != null) 
				row["Address1"] = branch.Address1;
			if (branch.Address2 != null) 
				row["Address2"] = branch.Address2;
			if (branch.City != null) 
				row["City"] = branch.City;
			if (branch.State != null) 
				row["State"] = branch.State;
			if (branch.ZipCode != null) 
				row["Zip"] = branch.ZipCode;
			if (branch.CountryID != -1) 
				row["CountryID"] = branch.CountryID;
			if (branch.Phone != null) 
				row["Phone"] = branch.Phone;
			if (branch.Fax != null) 
				row["Fax"] = branch.Fax;
			if (branch.Email != null) 
				row["Email"] = branch.Email;
			row["IsActive"] = Convert.ToInt32(branch.IsActive);
			string sid = branch.CompanyID;
			System.Guid csid = System.Guid.Empty;
			if (sid != csid.ToString()) 
				row["CompanyID"] = branch.CompanyID;
		}
		#endregion //Branches and Companys

		#region Departments - Initialization
		/// <summary>
		/// DeptID is always read; Name is copied only when present.
		/// </summary>
		private void FillDepartment(Department dept, DataRow row)
		{
			dept.ID = Convert.ToString(row["DeptID"]);
			if (!row.IsNull("Name")) 
				dept.Name = Convert.ToString(row["Name"]);

		}
		private void FillDepartmentRow(DataRow row, Department dept)
		{
			row["DeptID"] = dept.ID;
			if (dept.Name != null)
				row["Name"] = dept.Name;
		}
		#endregion //Departments

		#region WorkDayCalendars - Initialization

		/// <summary>
		/// Month, Day and WorkDayType are read in both modes, and WorkDayType is cast straight to
		/// CalendarDayType. isHolidayOnly chooses where the ID comes from: HolidayID for preset
		/// holidays, or DayID together with Year and Branch for stored calendar days.
		/// </summary>
		private void FillCalendarDay(CalendarDay day, DataRow row, bool isHolidayOnly)
		{
			day.Month = Convert.ToInt32(row["Month"]);
			day.Day = Convert.ToInt32(row["Day"]);

			day.Type = (CalendarDayType)Convert.ToInt32(row["WorkDayType"]);
			if (!row.IsNull("Description"))
				day.Description = Convert.ToString(row["Description"]);
			if (!row.IsNull("Notes"))
				day.Notes = Convert.ToString(row["Notes"]);
			if (isHolidayOnly)
				day.ID = Convert.ToString(row["HolidayID"]);
			else
			{
				day.ID = Convert.ToString(row["DayID"]);
				day.Year = Convert.ToInt32(row["Year"]);
				day.BranchID = Convert.ToString(row["Branch"]);
			}
		}
		/// <summary>
		/// Mirror of FillCalendarDay. Holiday mode writes only the columns the PresetHolidays
		/// queries select; calendar mode adds WorkDayCalendar's identity, year and derived columns.
		/// </summary>
		private void FillWorkDayCalendarRow(DataRow row, CalendarDay day, bool isHolidayOnly)
		{
			row["Month"] = day.Month;
			row["Day"] = day.Day;

			row["WorkDayType"] = (int)day.Type;
			if (day.Description != null)
				row["Description"] = day.Description;
			if (day.Notes != null)
				row["Notes"] = day.Notes;

			if (isHolidayOnly)
				row["HolidayID"] = day.ID;
			else
			{
				row["DayID"] = day.ID;
				row["Year"] = day.Year;
				// IsWorkDay is 1 only for CalendarDayType.WorkDay. FullDate is the short date text
				// formatted in the current culture. Century is Year/100 + 1 with integer division,
				// so year 1999 gives 20 and year 2000 gives 21. An impossible date such as month 2
				// day 30 makes the DateTime constructor throw ArgumentOutOfRangeException.
				row["IsWorkDay"] = Convert.ToInt32(day.Type == CalendarDayType.WorkDay);
				row["FullDate"] = (new System.DateTime(day.Year, day.Month, day.Day)).ToShortDateString();
				row["Branch"] = day.BranchID;
				row["Century"] = (day.Year/100)+1;
			}
		}
		#endregion //WorkDayCalendars

		#region DayOfWeek - Initialization
		/// <summary>
		/// The preset's DayOfWeek number maps to Day and its Name to Description; this mapping
		/// assigns no Month or Year.
		/// </summary>
		private void FillDayOfWeek(CalendarDay dow, DataRow row)
		{
			dow.ID = Convert.ToString(row["DayOfWeekID"]);
			dow.Day = Convert.ToInt32(row["DayOfWeek"]);
			if (!row.IsNull("Name"))
				dow.Description = Convert.ToString(row["Name"]);
			dow.Type = (CalendarDayType)Convert.ToInt32(row["WorkDayType"]);
		}
		/// <summary>
		/// Writes the key from dow.ID as well, which is how CreatePresetDayOfWeeks stores its new
		/// GUIDs. A null Description leaves Name unchanged.
		/// </summary>
		private void FillPresetDayOfWeeksRow(DataRow row, CalendarDay dow)
		{
			row["DayOfWeekID"] = dow.ID;
			row["DayOfWeek"] = dow.Day;
			if (dow.Description != null)
				row["Name"] = dow.Description;
			row["WorkDayType"] = (int)dow.Type;
		}
		#endregion //DayOfWeek

		#region FloatingHolidays - Initialization
		/// <summary>
		/// Only FloatingHolidayID is always read. Week's stored integer is cast directly to
		/// FloatingOfMonth.
		/// </summary>
		private void FillFloatingHoliday(FloatingHoliday day, DataRow row)
		{
			day.ID = Convert.ToString(row["FloatingHolidayID"]);
			if (!row.IsNull("Month"))
				day.Month = Convert.ToInt32(row["Month"]);
			if (!row.IsNull("DayOfWeek"))
				day.DayOfWeek = Convert.ToInt32(row["DayOfWeek"]);
			if (!row.IsNull("Week"))
				day.Week = (FloatingOfMonth)Convert.ToInt32(row["Week"]);
			if (!row.IsNull("Description"))
				day.Description = Convert.ToString(row["Description"]);
		}
		/// <summary>
		/// Month, DayOfWeek and Week are always written, Week as the enum's integer; only
		/// Description is skipped when null.
		/// </summary>
		private void FillFloatingHolidayRow(DataRow row, FloatingHoliday day)
		{
			row["FloatingHolidayID"] = day.ID;
			row["Month"] = day.Month;
			row["DayOfWeek"] = day.DayOfWeek;
			row["Week"] = (int)day.Week;
			if (day.Description != null)
				row["Description"] = day.Description;
		}
		#endregion //FloatingHolidays

		#region Shifts and ShiftInstances - Initialization
		/// <summary>
		/// Maps a ShiftInstance row. SIID is always read and every other column is optional.
		/// ShiftID goes to OwnerShiftID, the value that SaveShiftInstance and GetShiftInstance
		/// match on.
		/// </summary>
		private void FillShift(Shift shift, DataRow row)
		{
			shift.ID = Convert.ToString(row["SIID"]);
			if (!row.IsNull("ShiftOwnerID"))
				shift.ShiftOwnerID = Convert.ToString(row["ShiftOwnerID"]);
			if (!row.IsNull("ShiftOwnerType"))
				shift.ShiftOwnerType = (AccessLevel)Convert.ToInt32(row["ShiftOwnerType"]);
			if (!row.IsNull("DayID"))
				shift.CalendarDayID = Convert.ToString(row["DayID"]);
			if (!row.IsNull("StartHour"))
				shift.StartHour = Convert.ToDouble(row["StartHour"]);
			if (!row.IsNull("StartMinute"))
				shift.StartMinute = Convert.ToDouble(row["StartMinute"]);
			if (!row.IsNull("Duration"))
				shift.Duration = Convert.ToDouble(row["Duration"]);
			if (!row.IsNull("Description"))
				shift.Description = Convert.ToString(row["Description"]);
			if (!row.IsNull("ShiftID"))
				shift.OwnerShiftID = Convert.ToString(row["ShiftID"]);
		}
		/// <summary>
		/// Optional links are written only when set. The owner, day and OwnerShiftID values are
		/// skipped when they equal the empty GUID's text, and the owner type when it is
		/// AccessLevel.None, so the row's existing values stay in place. Start time and duration
		/// are always written.
		/// </summary>
		private void FillShiftInstanceRow(DataRow row, Shift shift)
		{
			row["SIID"] = shift.ID;
			string sowner = shift.ShiftOwnerID;
			System.Guid owner = System.Guid.Empty;
			if (sowner != owner.ToString())
				row["ShiftOwnerID"] = shift.ShiftOwnerID;
			if (shift.ShiftOwnerType != AccessLevel.None)
				row["ShiftOwnerType"] = shift.ShiftOwnerType;
			string sday = shift.CalendarDayID;
			System.Guid day = System.Guid.Empty;
			if (sday != day.ToString())
				row["DayID"] = shift.CalendarDayID;
			row["StartHour"] = shift.StartHour;
			row["StartMinute"] = shift.StartMinute;
			row["Duration"] = shift.Duration;
			if (shift.Description != null)
				row["Description"] = shift.Description;
			string sid = shift.OwnerShiftID;
			System.Guid oid = System.Guid.Empty;
			if (sid != oid.ToString())
				row["ShiftID"] = shift.OwnerShiftID;
		}
		/// <summary>
		/// Maps a template row from any of the three level tables, with the level deciding which
		/// key and owner columns are read. A level outside the three leaves ID and owner unset but
		/// still sets ShiftOwnerType.
		/// </summary>
		private void FillShift(Shift shift, DataRow row, AccessLevel accessLevel)
		{
			if (!row.IsNull("StartHour"))
				shift.StartHour = Convert.ToDouble(row["StartHour"]);
			if (!row.IsNull("StartMinute"))
				shift.StartMinute = Convert.ToDouble(row["StartMinute"]);
			if (!row.IsNull("Duration"))
				shift.Duration = Convert.ToDouble(row["Duration"]);
			if (!row.IsNull("Description"))
				shift.Description = Convert.ToString(row["Description"]);
			switch (accessLevel)
			{
				case AccessLevel.Company:
					shift.ID = Convert.ToString(row["CSID"]);
					shift.ShiftOwnerID = Convert.ToString(row["CompanyID"]);
					break;
				case AccessLevel.Branch:
					shift.ID = Convert.ToString(row["BSID"]);
					shift.ShiftOwnerID = Convert.ToString(row["BranchID"]);
					break;
				case AccessLevel.Department:
					shift.ID = Convert.ToString(row["DSID"]);
					shift.ShiftOwnerID = Convert.ToString(row["DepartmentID"]);
					break;
			}
			shift.ShiftOwnerType = accessLevel;
		}
		/// <summary>
		/// Counterpart of the level mapping above. StartHour, StartMinute and Duration are always
		/// written, and with an owner type outside the three levels no key or owner column is
		/// filled.
		/// </summary>
		private void FillShiftRow(DataRow row, Shift shift)
		{
			row["StartHour"] = shift.StartHour;
			row["StartMinute"] = shift.StartMinute;
			row["Duration"] = shift.Duration;
			if (shift.Description != null)
				row["Description"] = shift.Description;
			switch (shift.ShiftOwnerType)
			{
				case AccessLevel.Company:
					row["CSID"] = shift.ID;
					row["CompanyID"] = shift.ShiftOwnerID;
					break;
				case AccessLevel.Branch:
					row["BSID"] = shift.ID;
					row["BranchID"] = shift.ShiftOwnerID;
					break;
				case AccessLevel.Department:
					row["DSID"] = shift.ID;
					row["DepartmentID"] = shift.ShiftOwnerID;
					break;
			}
		}
		#endregion //Shifts
		#endregion //Initialization Routines
	}
}
