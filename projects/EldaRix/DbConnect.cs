using System;
using System.Data;
using System.Configuration;
using System.Data.SqlClient;
using System.Security;
using System.Security.Principal;
using ZALDETIAShared;
using ZALDETIAShared.BLL;
using ZALDETIAShared.Data;
using ZALDETIAShared.Components;


namespace EldaRix
{
	/// <summary>
	/// ZALDETIADb provides the objects and methods necessary to communicate with 
	/// the ZALDETIACode API
	/// </summary>
	/// <remarks>
	/// Remoting calls for this application go through this class's method
	///</remarks>
	public class DbConnect : MarshalByRefObject
	{
		/// <summary>
		/// One compressor is shared by all the Zip methods of this instance. The size passed with
		/// each compressed payload must come from the same pair of CompressString and
		/// DecompressString.
		/// </summary>
		private ZipManager	m_pZipManager;
		/// <summary>
		/// Fixed once in the constructor. Changing the LogType setting only takes effect for
		/// instances created afterwards.
		/// </summary>
		LogType				m_CurrentLog;

		#region Constructor
		/// <summary>
		/// Default constructor
		/// </summary>
		public DbConnect()
		{
			m_pZipManager = new ZipManager();
			String sLogType = ConfigurationSettings.AppSettings["LogType"];
			// The comparison ignores case, so "Verbose" and "VERBOSE" both turn on per-call
			// tracing. Any other value gives simple logging, which records only failures.
			if (sLogType != null && sLogType.ToLower() == "verbose")
			{
				m_CurrentLog = LogType.Verbose;
			}
			else
			{
				m_CurrentLog = LogType.Simple;//This is the case by default
			}
		}
		#endregion

		#region Utility methods
		/// <summary>
		/// Decrypts encrypted string
		/// </summary>
		/// <param name="connectionString">The encrypted string</param>
		/// <returns>The decrypted string</returns>
		private string DecryptionConnectionString(string connectionString)
		{
			return ZALDETIAShared.Components.DataProtection.Decrypt(connectionString);
		}

		/// <summary>
		/// Encloses a database name in brackets for use as an identifier in a sql statement
		/// </summary>
		/// <param name="name">The database name, with or without enclosing brackets</param>
		/// <returns>The bracketed database name</returns>
		private static string QuoteDatabaseName(string name)
		{
			// Null is treated as an empty name, which gives "[]".
			string sName = name ?? String.Empty;
			// A name that is already bracketed is unwrapped, and its doubled closing brackets are
			// undone before escaping again, so quoting is never applied twice. For example,
			// "Sales" and "[Sales]" both give "[Sales]", and "a]b" gives "[a]]b]".
			if (sName.Length >= 2 && sName.StartsWith("[") && sName.EndsWith("]"))
				sName = sName.Substring(1, sName.Length - 2).Replace("]]", "]");
			// Doubling every "]" keeps the name a single identifier, so it cannot close the
			// bracket early.
			return "[" + sName.Replace("]", "]]") + "]";
		}
		#endregion

		#region Users Table methods
		/// <summary>
		/// Gets the UserName of a user
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="UserID">The UserID of a user</param>
		/// <returns>The username</returns>
		public string GetUserName(string connectionString, string userName, System.Guid UserID)
		{
			string userNameResult = String.Empty;
			String sSql = "select username from users where userid ='" + UserID.ToString() + "'";

			// On any error the method logs it and returns an empty string, so a failed lookup
			// looks the same as a user with no name.
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetUserName (" + userName + ")");
				userNameResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetUserName failed (" + userName + ")");
			}

			return userNameResult;			
		}
		#endregion

		#region Common Table methods
		/// <summary>
		/// Gets the common row lock
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The common lock</returns>
		/// <remarks>
		/// The common row lock is used to controll concurrent access to the common table.
		/// This type of locking cannot be timed out, it must be released by the same process
		/// that initially gets the lock - in effect a mutex.
		/// </remarks>
		public CommonObj GetCommonLock(string connectionString, string userName)
		{
			CommonObj		commonRow = null;
			String			sSql = "select [ID], LockID, LockDate from Common";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetCommonLock (" + userName + ")");
				DataSet myDataSet = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);

				if (myDataSet.Tables[0].Rows.Count > 0)
				{
					DataRow myRow = myDataSet.Tables[0].Rows[0];

					// setup structure
					commonRow = new CommonObj();
					commonRow.ID = Convert.ToInt32(myRow["ID"]);
					commonRow.LockID = ZALDETIAShared.Components.DataManager.ConvertToGuid(myRow["LockID"]);
					// A NULL LockDate becomes DateTime.MinValue. A NULL LockID becomes whatever
					// ConvertToGuid yields for DBNull.
					commonRow.LockDate =  ZALDETIAShared.Components.DataManager.ConvertToDateTime(myRow["LockDate"], DateTime.MinValue);
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetCommonLock failed (" + userName + ")");
			}

			return commonRow;			
		}

		/// <summary>
		/// Gets the common project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A string containing the common project information</returns>
		private string GetCommonProject(string connectionString, string userName)
		{
			String projectResult = String.Empty;
			String sSql = "Select project from common";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetCommonProject (" + userName + ")");
				// A failed read returns an empty string, not an exception.
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetCommonProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetCommonProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="originalSize">The size of the project before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed common project represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetCommonProjectZip(string connectionString, string userName, ref int originalSize)
		{
			// CompressString sets originalSize, and the client needs that value to decompress.
			return m_pZipManager.CompressString(GetCommonProject(connectionString, userName), ref originalSize);
		}

		/// <summary>
		/// Gets the common script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A string containing the common script information</returns>
		private string GetCommonScript(string connectionString, string userName)
		{
			String scriptResult = String.Empty;
			String sSql = "Select script from common";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetCommonScript (" + userName + ")");
                scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetCommonScript failed (" + userName + ")");
			}

			return scriptResult;			
		}

		/// <summary>
		/// Gets the common moniker
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A string containing the common moniker information</returns>
		public string GetCommonMoniker(string connectionString, string userName)
		{
			String monikerResult = String.Empty;
			String sSql = "Select moniker from common";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetCommonMoniker (" + userName + ")");
                monikerResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetCommonMoniker failed (" + userName + ")");
			}

			return monikerResult;			
		}

		/// <summary>
		/// Gets the length of the common script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>
		/// The length of the common script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetCommonScriptLen(string connectionString, string userName)
		{
			// The script is cast to char before Len is taken. A NULL script or a failed query
			// gives 0.
			String sSql = "select Len(Cast(script as char))  from common";
			int len = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetCommonScriptLen (" + userName + ")");

				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetCommonScriptLen failed. (" + userName + ")");
			}

			return len;
		}

		/// <summary>
		/// Gets the common leadtime parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The common leadtime as integer</returns>
		public int GetCommonLeadTime(string connectionString, string userName)
		{
			// -1 only survives if the call throws. A NULL lead time reads as 0.
			int leadTimeResult = -1;//Assume result is invalid elsewise
			String sSql = "Select leadtime from common";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetCommonLeadTime (" + userName + ")");

                // The default of 0 applies when the stored value is NULL or cannot be converted.
                leadTimeResult = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetCommonLeadTime failed (" + userName + ")");
			}

			return leadTimeResult;
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetCommonScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="dataSize">The size of the script before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed common script represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetCommonScriptZip(string connectionString, string userName, ref int dataSize)
		{
			return m_pZipManager.CompressString(GetCommonScript(connectionString, userName), ref dataSize);
		}			

		/// <summary>
		/// Updates the common leadtime parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="nLeadTime">The new leadtime as an integer</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateLeadTime(string connectionString, string userName, int nLeadTime)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateLeadTime (" + userName + ")");
				SqlParameter _leadTimeParam = new SqlParameter("@LeadTime", SqlDbType.Int);
				_leadTimeParam.Value = nLeadTime;

				// The result is the affected-row count from the procedure, and stays -1 when the
				// call throws.
				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateLeadTime", _leadTimeParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateLeadTime failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates the common lock parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="lockId">The new lock for the common table</param>
		/// <param name="lockDate">The DateTime indicating locking time for the table</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateCommonLock(string connectionString, string userName, System.Guid lockId, System.DateTime lockDate)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateCommonLock (" + userName + ")");
				// Set up input parameter lockId
				SqlParameter _lockIdParam = new SqlParameter("@LockID", SqlDbType.UniqueIdentifier);
				// Guid.Empty is sent as NULL, so passing Guid.Empty releases the common lock
				// rather than storing an all-zero id.
				if (lockId == System.Guid.Empty)
					_lockIdParam.Value = System.DBNull.Value;
				else
					_lockIdParam.Value = lockId;

				// Set up input parameter locDate
				SqlParameter _lockDateParam = new SqlParameter("@LockDate", SqlDbType.DateTime);
				// The date is always sent, even when the lock is being cleared.
				_lockDateParam.Value = lockDate;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateCommonLock", _lockIdParam, _lockDateParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateCommonLock failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates the common project parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sProject">The new project</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode project data before calling
		/// </remarks>
		private int UpdateCommonProject(string connectionString, string userName, String sProject)
		{
			int nResult = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateCommonProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateCommonProject", _projectParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateCommonProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates the common script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sScript">The new script</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode script data before calling
		/// </remarks>
		private int UpdateCommonScript(string connectionString, string userName, string sScript)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateCommonScript (" + userName + ")");

				// The current script is read first so that an unchanged script is not rewritten.
				// If this read fails it yields an empty string, so any non-blank input is then
				// written.
				string dbScript = GetCommonScript(connectionString, userName);
				// Leading and trailing whitespace is ignored. Scripts that differ only there count
				// as unchanged, the update is skipped and 1 is returned.
				if(dbScript.Trim() != sScript.Trim())
				{

					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateCommonScript", _scriptParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateCommonScript (" + userName + "). No changes made - DB has not been updated.");
				}

			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateCommonScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Updates the common script parameter using compressed script data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed script</param>
		/// <param name="originalsize">The original uncompressed script size</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateCommonScriptZip(string connectionString, string userName, byte[] input, int originalsize)
		{
			// The size must be the one produced when the client compressed the data, or
			// decompression cannot rebuild the string.
			string ret = m_pZipManager.DecompressString(input, originalsize);

			return UpdateCommonScript(connectionString, userName, ret);
		}

		/// <summary>
		/// Updates the common project parameter using compressed project data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed project</param>
		/// <param name="originalsize">The original uncompressed project size</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateCommonProjectZip(string connectionString, string userName, byte[] input, int originalsize)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateCommonProject(connectionString, userName, ret);
		}	
		#endregion

		#region Library Table methods
		/// <summary>
		/// Gets the library project parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A string containing the library project information</returns>
		private string GetLibraryProject(string connectionString, string userName)
		{
			string projectResult = String.Empty;
			String strSQL = "select project from Library";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetLibraryProject (" + userName + ")");

				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, strSQL));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetLibraryProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetLibraryProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="originalSize">The size of the project before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed Library project represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetLibraryProjectZip(string connectionString, string userName, ref int originalSize)
		{
			return m_pZipManager.CompressString(GetLibraryProject(connectionString, userName), ref originalSize);
		}

		/// <summary>
		/// Gets the library script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A string containing the library script information</returns>
		private string GetLibraryScript(string connectionString, string userName)
		{
			string scriptResult = String.Empty;
			String scriptSQL = "select script from Library";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetLibraryScript (" + userName + ")");

				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, scriptSQL));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetLibraryScript failed (" + userName + ")");
			}

			return scriptResult;			
		}

		#region PKLibrary
		/// <summary>
		/// Gets a list of PKLibrary items from the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>List of PKLibrary items</returns>
		private DataSet GetPKLibraryList(string connectionString, string userName)
		{
			// Ordered by Name so the client list is alphabetical. The script and project columns
			// are left out to keep the list small.
			String			strSQL = "select ID, Name, LockID, LockDate, CreationDate, LastModified from PKLibrary order by Name";
			DataSet			libraryListResult = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetPKLibraryList (" + userName + ")");
				libraryListResult = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, strSQL);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetPKLibraryList failed (" + userName + ")");
			}

			return libraryListResult;			
		}

		/// <summary>
		/// Gets the librarys moniker
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A string containing the library moniker information</returns>
		public string GetLibraryMoniker(string connectionString, string userName)
		{
			string monikerResult = String.Empty;
			String strSQL = "select moniker from Library";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetLibraryMoniker (" + userName + ")");

				monikerResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, strSQL));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetLibraryMoniker failed (" + userName + ")");
			}

			return monikerResult;			
		}

		/// <summary>
		/// Gets the length of the library script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>
		/// The length of the Library script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetLibraryScriptLen(string connectionString, string userName)
		{
			String strSQL = "select Len(Cast(script as char))  from library";
			int len = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetLibraryScriptLen (" + userName + ")");

				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, strSQL), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetLibraryScriptLen failed. (" + userName + ")");
			}

			return len;
		}

		/// <summary>
		/// Determines whether or a specified PKLibrary item is already named (based on an ID)
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="Name">The name of a PKLibrary item</param>
		/// <param name="ID">The ID of a PKLibrary item</param>
		/// <returns>True if the item is already named; false otherwise</returns>
		public bool IsDuplicatePKLibraryName(string connectionString, string userName, string Name, int ID)
		{
			bool success = false;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("IsDuplicatePKLibraryName (" + userName + ")");

				string sSql;
				// For an existing item (ID > 0) its own row is excluded, so keeping its current
				// name is not reported as a duplicate. An ID of 0 or below means a new item, and
				// every row is checked.
				if (ID > 0)
					sSql = "select ID from pklibrary where id <> " + ID.ToString() + " and name = @Name";
				else
					sSql = "select ID from pklibrary where name = @Name";
				SqlParameter _nameParam = new SqlParameter("@Name", SqlDbType.VarChar);
				// A null name is compared as an empty string.
				_nameParam.Value = Name ?? String.Empty;

				// Only the first matching ID is read. No match gives null, which Convert.ToInt32
				// turns into 0, meaning not a duplicate.
				int count = System.Convert.ToInt32(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _nameParam));
				success = count > 0 ? true : false;
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | IsDuplicatePKLibraryName failed (" + userName + ")");
			}

			return success;
		}
		#endregion

		/// <summary>
		/// Determines whether or not the Library exists
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>True if the Library exists; false otherwise</returns>
		public bool IsLibraryExists(string connectionString, string userName)
		{
			bool success = false;
			String strSQL = "select count(*) from Library";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("IsLibraryExists (" + userName + ")");

				// True when the Library table has at least one row. A query failure reports false.
				int count = System.Convert.ToInt32(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, strSQL));
				success = count > 0 ? true : false;
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | IsLibraryExists failed (" + userName + ")");
			}

			return success;
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetLibraryScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="dataSize">The size of the script before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed Library script represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetLibraryScriptZip(string connectionString, string userName, ref int dataSize)
		{
			return m_pZipManager.CompressString(GetLibraryScript(connectionString, userName), ref dataSize);
		}

		/// <summary>
		/// Creates a new library object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The moniker of the new library object</param>
		/// <returns>
		/// Returns ID of new library object if successful;
		/// returns -1 if unsuccessful
		/// </returns>
		public int CreateNewLibrary(string connectionString, string userName, string sMoniker)
		{
			int theNewId = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("CreateNewLibrary (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				// The procedure's return value is taken as the new library id. -1 remains if the
				// call throws.
				theNewId = System.Convert.ToInt32(ZALDETIAShared.Data.SqlHelper.ExecuteNonQueryReturn(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "CreateLibrary", _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | \nCreateNewLibrary failed (" + userName + ")");
			}
				
			return theNewId;
		}

		/// <summary>
		/// Updates a library projects
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sProject">Library project encoded as a string</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode library project data before calling
		/// </remarks>
		private int UpdateLibraryProject(string connectionString, string userName, string sProject)
		{
			int nResult = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateLibraryProject (" + userName + ")");

				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateLibraryProject", _projectParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateLibraryProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates a library script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sScript">Library script encoded as a string</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode library script data before calling
		/// </remarks>
		private int UpdateLibraryScript(string connectionString, string userName, string sScript)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateLibraryScript (" + userName + ")");

				string dbScript = GetLibraryScript(connectionString, userName);
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateLibraryScript", _scriptParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateLibraryScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateLibraryScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Updates a library script with compressed script data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed library script</param>
		/// <param name="originalsize">The original uncompressed library script size</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateLibraryScriptZip(string connectionString, string userName, byte[] input, int originalsize)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);

			return UpdateLibraryScript(connectionString, userName, ret);
		}

		/// <summary>
		/// Updates a library project with compressed project data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed library project</param>
		/// <param name="originalsize">The original uncompressed library project size</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateLibraryProjectZip(string connectionString, string userName, byte[] input, int originalsize)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateLibraryProject(connectionString, userName, ret);
		}	

		/// <summary>
		/// Updates a PKLibrary project with compressed project data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed PKLibrary project</param>
		/// <param name="originalsize">The original uncompressed PKLibrary project size</param>
		/// <param name="sMoniker">The moniker of the appropriate library</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdatePKLibraryProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdatePKLibraryProject(connectionString, userName, ret, sMoniker);
		}	

		/// <summary>
		/// Updates a PKLibrary script with compressed script data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed PKLibrary script</param>
		/// <param name="originalsize">The original uncompressed PKLibrary script size</param>
		/// <param name="sMoniker">The moniker of the appropriate library</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdatePKLibraryScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdatePKLibraryScript(connectionString, userName, ret, sMoniker);
		}

		/// <summary>
		/// Updates a PKLibrary script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sScript">PKLibrary script encoded as a string</param>
		/// <param name="sMoniker">The moniker of the appropriate library</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode library script data before calling
		/// </remarks>
		public int UpdatePKLibraryScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdatePKLibraryScript (" + userName + ")");

				// The id is parsed from the moniker inside the try, so a moniker without a numeric
				// tail is logged and -1 is returned.
				string dbScript = GetPKLibraryScript(connectionString, userName, sMoniker);
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _projectParam = new SqlParameter("@Script", SqlDbType.Text);
					_projectParam.Value = sScript;
					SqlParameter _idParam = new SqlParameter("@ID", SqlDbType.Int, 4);
					// The row is located by the number at the end of the moniker, not by the
					// moniker text.
					_idParam.Value = GetIDFromMoniker(sMoniker);

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdatePKLibraryScript", _projectParam, _idParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdatePKLibraryScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdatePKLibraryScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Updates a PKLibrary project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sScript">PKLibrary project encoded as a string</param>
		/// <param name="sMoniker">The moniker of the appropriate library</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode library script data before calling
		/// </remarks>
		public int UpdatePKLibraryProject(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdatePKLibraryProject (" + userName + ")");

				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sScript;
				SqlParameter _idParam = new SqlParameter("@ID", SqlDbType.Int, 4);
				_idParam.Value = GetIDFromMoniker(sMoniker);

				nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdatePKLibraryProject", _projectParam, _idParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdatePKLibraryProject failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetPKLibraryProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The moniker of the appropriate library</param>
		/// <param name="dataSize">The size of the project before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed PKLibrary project represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetPKLibraryProjectZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			// The script and project getters build their SQL from GetIDFromMoniker before their
			// try block, so a bad moniker throws to the remote caller instead of being logged.
			string project = GetPKLibraryProject(connectionString, userName, moniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetPKLibraryScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The moniker of the appropriate library</param>
		/// <param name="dataSize">The size of the script before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed PKLibrary script represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetPKLibraryScriptZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string script = GetPKLibraryScript(connectionString, userName, moniker);
			return m_pZipManager.CompressString(script, ref dataSize);
		}

		/// <summary>
		/// Gets the project of a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The moniker of the appropriate library</param>
		/// <returns>The PKLibrary project</returns>
		public string GetPKLibraryProject(string connectionString, string userName, string moniker)
		{
			string projectResult = "";
			// The id is parsed before the try, so a FormatException from a malformed moniker is
			// not caught here.
			String sSql = "select project from PKLibrary where ID = " + GetIDFromMoniker(moniker);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetPKLibraryProject (" + userName + ")");
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetPKLibraryProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// Gets the script of a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The moniker of the appropriate library</param>
		/// <returns>The PKLibrary script</returns>
		public string GetPKLibraryScript(string connectionString, string userName, string moniker)
		{
			string scriptResult = "";
			String sSql = "select script from PKLibrary where ID = " + GetIDFromMoniker(moniker);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetPKLibraryScript (" + userName + ")");
				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetPKLibraryScript failed (" + userName + ")");
			}

			return scriptResult;	
		
		}

		/// <summary>
		/// Query the pklibrary table for a list of library objects, returning a compressed
		/// dataset of the results
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The resulting pklibrary object list as a compressed dataset</returns>
		public DataSetObj GetPKLibraryListZip(string connectionString, string userName)
		{
			DataSet ds = GetPKLibraryList(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// Update a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="ID">The new pklibrary ID</param>
		/// <param name="Name">The new pklibrary name</param>
		/// <returns>True if the update is successful; False otherwise</returns>
		public int UpdatePKLibrary(string connectionString, string userName, int ID, string Name)
		{
			int result = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdatePKLibrary (" + userName + ")");
				SqlParameter _nameParam = new SqlParameter("@Name", SqlDbType.VarChar);
				_nameParam.Value = Name;
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				_IDParam.Value = ID;

				// The procedure's first result column is returned. No row, NULL or a failure all
				// give 0.
				result = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdatePKLibrary", _nameParam, _IDParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdatePKLibrary failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Determines whether or a pklibrary object is locked
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="ID">The ID of the pklibrary object</param>
		/// <returns>True if the object is locked, False otherwise</returns>
		public bool IsPKLibraryLocked(string connectionString, string userName, int ID)
		{
			bool success = false;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("IsPKLibraryLocked (" + userName + ")");
				// GetPKLibraryLockID swallows its own errors and returns Guid.Empty, so a failed
				// lookup reports the item as unlocked.
				System.Guid guid = GetPKLibraryLockID(connectionString, userName, ID);

				// Check for an empty GUID, indicating no lock ID is set
				if (guid != System.Guid.Empty)
					success = true;
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | IsPKLibraryLocked failed (" + userName + ")");
			}

			return success;
		}

		/// <summary>
		/// Gets the lock ID of a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="ID">The ID of the pklibrary object</param>
		/// <returns>The lock ID os a pklibrary object</returns>
		public System.Guid GetPKLibraryLockID(string connectionString, string userName, int ID)
		{
			System.Guid lockID = System.Guid.Empty;
			String sSql = "select lockid from pklibrary where id = " + ID.ToString();

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetPKLibraryLockID (" + userName + ")");
				// A NULL lockid, or no row for the id, converts to the value that means no lock.
				lockID = ZALDETIAShared.Components.DataManager.ConvertToGuid(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetPKLibraryLockID failed (" + userName + ")");
			}

			return lockID;			
		}

		/// <summary>
		/// Unlocks a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="ID">The ID of the pklibrary object</param>
		/// <returns>True if the object is unlocked, False otherwise</returns>
		public int UnlockPKLibrary(string connectionString, string userName, int ID)
		{
			int result = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UnlockPKLibrary (" + userName + ")");
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				_IDParam.Value = ID;

				result = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UnlockPKLibrary", _IDParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UnlockPKLibrary failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Locks a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="ID">The ID of the pklibrary object</param>
		/// <param name="LockID">The lockID to associate with the object</param>
		/// <returns>True if the object was locked successfully, False otherwise</returns>
		public int LockPKLibrary(string connectionString, string userName, int ID, System.Guid LockID)
		{
			int result = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("LockPKLibrary (" + userName + ")");
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				_IDParam.Value = ID;
				SqlParameter _LockIDParam = new SqlParameter("@LockID", SqlDbType.UniqueIdentifier);
				// The lock id is sent as given. Guid.Empty is not mapped to NULL here, unlike
				// UpdateCommonLock.
				_LockIDParam.Value = LockID;

				result = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "LockPKLibrary", _IDParam, _LockIDParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | LockPKLibrary failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Deletes a pklibrary object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="ID">The ID of the pklibrary object</param>
		/// <returns>True if the object was deleted successfully, False otherwise</returns>
		public int DeletePKLibrary(string connectionString, string userName, int ID)
		{
			int result = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("DeletePKLibrary (" + userName + ")");
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				_IDParam.Value = ID;

				result = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "DeletePKLibrary", _IDParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | DeletePKLibrary failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Adds a new PKLibrary item to the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="Name">The name of the new pklibrary object</param>
		/// <returns>True if the name was added succesfully, False otherwise</returns>
		public int AddPKLibrary(string connectionString, string userName, string Name)
		{
			int result = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("AddPKLibrary (" + userName + ")");
				SqlParameter _nameParam = new SqlParameter("@Name", SqlDbType.VarChar);
				_nameParam.Value = Name;

				result = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "AddPKLibrary", _nameParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | AddPKLibrary failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Utility method to locate the ID that is present within a moniker string
		/// </summary>
		/// <param name="moniker">The moniker in question</param>
		/// <returns>The ID stored within the moniker</returns>
		private int GetIDFromMoniker(string moniker)
		{
			int index = moniker.LastIndexOf("/");
			
			// Int32.Parse throws FormatException for a non-numeric tail and ArgumentNullException
			// for a null moniker.
			return Int32.Parse(moniker.Remove(0, index+1));
		}
		#endregion

		#region Clients Table methods
		/// <summary>
		/// Gets the list of clients
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		private DataSet GetClient(string connectionString, string userName)
		{
			String sSql = "select ClientID, ClientName, IntegrationID from Clients order by ClientName";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetClient (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetClient failed (" + userName + ")");
			}

			return ds;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetClient()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing table of clients</returns>
		public DataSetObj GetClientZip(string connectionString, string userName)
		{
			DataSet ds = GetClient(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// Adds a row with discount info to the Discount2Client table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The Discount2Client data object</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int AddDiscounts2Clients(string connectionString, string userName, Discounts2ClientsObj obj)
		{
			// 0 is returned if the call throws, not -1.
			int nResult = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("AddDiscounts2Clients (" + userName + ")");
				SqlParameter _ClientIDParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
				_ClientIDParam.Value = obj.ClientID;
				SqlParameter _DiscountIDParam = new SqlParameter("@DiscountID", SqlDbType.UniqueIdentifier);
				_DiscountIDParam.Value = obj.DiscountID;
				SqlParameter _DiscountPercentParam = new SqlParameter("@DiscountPercent", SqlDbType.Float);
				_DiscountPercentParam.Value = obj.DiscountPercent;
				SqlParameter _PresetDiscountIDParam = new SqlParameter("@PresetDiscountID", SqlDbType.UniqueIdentifier);
				// Guid.Empty means no preset discount and is stored as NULL.
				if (obj.PresetDiscountID == System.Guid.Empty)
					_PresetDiscountIDParam.Value = System.DBNull.Value;
				else
					_PresetDiscountIDParam.Value = obj.PresetDiscountID;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "AddDiscounts2Clients", _ClientIDParam, _DiscountIDParam, _DiscountPercentParam, _PresetDiscountIDParam);

				// Users of the client are marked as updated only when a row actually changed. A
				// failure there is logged inside that method and does not change this result.
				if (nResult > 0)
					UpdateUserLastUpdateDate(connectionString, userName, obj.ClientID);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | AddDiscounts2Clients failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Updates the LastUpdateDate of any user associated with a given client
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="clientID">The clientID of the clients to be updated</param>
		/// <returns>1 if successful; otherwise -1</returns>
		public int UpdateUserLastUpdateDate(string connectionString, string userName, System.Guid clientID)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateUserLastUpdateDate (" + userName + ")");

				SqlParameter _ClientIDParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
				_ClientIDParam.Value = clientID;


				// The result is the number of user rows touched, which can be 0 when the client
				// has no users.
				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateUserLastUpdateDate", _ClientIDParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateUserLastUpdateDate failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Deletes a row with discount info in Discounts2Clients table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="clientID">The ClientID of the record in the Discounts2Client table</param>
		/// <param name="discountID">discountID of the record in the Discounts2Client table</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int DeleteDiscounts2Clients(string connectionString, string userName, System.Guid clientID, System.Guid discountID)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("DeleteDiscounts2Clients (" + userName + ")");
				SqlParameter _ClientIDParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
				_ClientIDParam.Value = clientID;
				SqlParameter _DiscountIDParam = new SqlParameter("@DiscountID", SqlDbType.UniqueIdentifier);
				_DiscountIDParam.Value = discountID;

				// The number of rows updated can be > 1, 
				// the reason being the same discount can be applied to multiple categories
				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "DeleteDiscounts2Clients", _ClientIDParam, _DiscountIDParam);

				// Any positive count, not just 1, triggers the user date update.
				if (nResult > 0)
					UpdateUserLastUpdateDate(connectionString, userName, clientID);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | DeleteDiscounts2Clients failed. (" + userName + ")");
			}

			return nResult;
		}


		/// <summary>
		/// Updates a row with discount info in the Discount2Client table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The Discount2Client data object</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int UpdateDiscounts2Clients(string connectionString, string userName, Discounts2ClientsObj obj)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateDiscounts2Clients (" + userName + ")");
				SqlParameter _ClientIDParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
				_ClientIDParam.Value = obj.ClientID;
				SqlParameter _DiscountIDParam = new SqlParameter("@DiscountID", SqlDbType.UniqueIdentifier);
				_DiscountIDParam.Value = obj.DiscountID;
				SqlParameter _OldDiscountIDParam = new SqlParameter("@OldDiscountID", SqlDbType.UniqueIdentifier);
				// OldDiscountID identifies the existing row, so the discount id itself can be
				// changed in the same call.
				_OldDiscountIDParam.Value = obj.OldDiscountID;
				SqlParameter _DiscountPercentParam = new SqlParameter("@DiscountPercent", SqlDbType.Float);
				_DiscountPercentParam.Value = obj.DiscountPercent;
				SqlParameter _PresetDiscountIDParam = new SqlParameter("@PresetDiscountID", SqlDbType.UniqueIdentifier);
				if (obj.PresetDiscountID == System.Guid.Empty)
					_PresetDiscountIDParam.Value = System.DBNull.Value;
				else
					_PresetDiscountIDParam.Value = obj.PresetDiscountID;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateDiscounts2Clients", _ClientIDParam, _DiscountIDParam, _OldDiscountIDParam, _DiscountPercentParam, _PresetDiscountIDParam);

				if (nResult > 0)
					UpdateUserLastUpdateDate(connectionString, userName, obj.ClientID);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateDiscounts2Clients failed. (" + userName + ")");
			}

			return nResult;
		}
		#endregion

		#region ParadigmEDI Table methods
		/// <summary>
		/// Gets the ParadigmEDI list
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		/// <remarks>This method gets some of the data from the ParadigmEDI table; the rest is retrieved 
		/// by calling GetParadigmEDIXML()</remarks>
		private DataSet GetParadigmEDI(string connectionString, string userName)
		{
			String sSql = "select ID, CustomerItemNum, EDICode, Description, WSID from ParadigmEDI order by CustomerItemNum";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParadigmEDI (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParadigmEDI failed. (" + userName + ")");
			}

			return ds;		
		}

		/// <summary>
		/// Gets the XML of a ParadigmEDI record
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The ID corresponding to the record that the user wants</param>
		/// <returns>A string of XML representing a ParadigmEDIObj</returns>
		/// <remarks>This method gets the xml data from the ParadigmEDI table.</remarks>
		private string GetParadigmEDIXML(string connectionString, string userName, string id)
		{
			// XML is read separately from the list query so the list stays small. The id is sent
			// as a parameter, and null becomes an empty string.
			string sCompleteSql = "select [XML] from ParadigmEDI where ID = @ID";
			String sResults = string.Empty;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParadigmEDIXML (" + userName + ")");
				SqlParameter _idParam = new SqlParameter("@ID", SqlDbType.VarChar);
				_idParam.Value = id ?? String.Empty;
				sResults = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sCompleteSql, _idParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParadigmEDIXML failed. (" + userName + ")");
			}

			return sResults;
		}

		/// <summary>
		/// Gets the zipped version of a string of XML representing a ParadigmEDIObj
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The ID corresponding to the record that the user wants</param>
		/// <param name="originalsize">The size of the XML string</param>
		/// <returns>The compressed XML representing a ParadigmEDIObj</returns>
		/// <remarks>This method gets the xml data from the ParadigmEDI table.</remarks>
		public byte[] GetParadigmEDIXMLZip(string connectionString, string userName, string id, ref int originalsize)
		{
			string xml = GetParadigmEDIXML(connectionString, userName, id);
			byte[] data = m_pZipManager.CompressString(xml, ref originalsize);

			return data;
		}

		/// <summary>
		/// Returns the zipped results of a call to GetParadigmEDI()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing table of ParadigmEDI</returns>
		public DataSetObj GetParadigmEDIZip(string connectionString, string userName)
		{
			DataSet ds = GetParadigmEDI(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);

		}
		#endregion

		#region GrilleApp Table methods
		/// <summary>
		/// Adds a new GrilleApp row to the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The GrilleApp data object</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int AddGrilleApp(string connectionString, string userName, GrilleAppObj obj)
		{
			int nResult = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("AddGrilleApp (" + userName + ")");
				SqlParameter _GAIParam = new SqlParameter("@GAI", SqlDbType.Int);
				_GAIParam.Value = obj.GAI;
				SqlParameter _DisplayNameParam = new SqlParameter("@DisplayName", SqlDbType.VarChar, 50);
				_DisplayNameParam.Value = obj.DisplayName;
				SqlParameter _BarThicknessParam = new SqlParameter("@BarThickness", SqlDbType.Float);
				_BarThicknessParam.Value = obj.BarThickness;
				SqlParameter _ExteriorOffsetParam = new SqlParameter("@ExteriorOffset", SqlDbType.Float);
				_ExteriorOffsetParam.Value = obj.ExteriorOffset;
				SqlParameter _InteriorOffsetParam = new SqlParameter("@InteriorOffset", SqlDbType.Float);
				_InteriorOffsetParam.Value = obj.InteriorOffset;
				SqlParameter _InternalOffsetParam = new SqlParameter("@InternalOffset", SqlDbType.Float);
				_InternalOffsetParam.Value = obj.InternalOffset;
				SqlParameter _LightSpeedOffsetHeadParam = new SqlParameter("@LightSpeedOffsetHead", SqlDbType.Float);
				_LightSpeedOffsetHeadParam.Value = obj.LightSpeedOffsetHead;
				SqlParameter _LightSpeedOffsetSideParam = new SqlParameter("@LightSpeedOffsetSide", SqlDbType.Float);
				_LightSpeedOffsetSideParam.Value = obj.LightSpeedOffsetSide;
				SqlParameter _MinDistanceParam = new SqlParameter("@MinDistance", SqlDbType.Float);
				_MinDistanceParam.Value = obj.MinDistance;
				SqlParameter _TDLParam = new SqlParameter("@TDL", SqlDbType.Int);
				_TDLParam.Value = obj.TDL;
				SqlParameter _MonikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_MonikerParam.Value = obj.Moniker;
				SqlParameter _GrilleAppOrderParam = new SqlParameter("@GrilleAppOrder", SqlDbType.Int);
				_GrilleAppOrderParam.Value = obj.GrilleAppOrder;

				// The parameters match the stored procedure by name. Adding a column means adding
				// a parameter here and in UpdateGrilleApp.
				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "AddGrilleApp", _GAIParam, _DisplayNameParam, _BarThicknessParam, _ExteriorOffsetParam, _InteriorOffsetParam, _InternalOffsetParam, _LightSpeedOffsetHeadParam, _LightSpeedOffsetSideParam, _MinDistanceParam, _TDLParam, _MonikerParam, _GrilleAppOrderParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | AddGrilleApp failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Updates a row with GrilleApp info
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The GrilleApp data object</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int UpdateGrilleApp(string connectionString, string userName, GrilleAppObj obj)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrilleApp (" + userName + ")");
				SqlParameter _GAIParam = new SqlParameter("@GAI", SqlDbType.Int);
				_GAIParam.Value = obj.GAI;
				SqlParameter _DisplayNameParam = new SqlParameter("@DisplayName", SqlDbType.VarChar, 50);
				_DisplayNameParam.Value = obj.DisplayName;
				SqlParameter _BarThicknessParam = new SqlParameter("@BarThickness", SqlDbType.Float);
				_BarThicknessParam.Value = obj.BarThickness;
				SqlParameter _ExteriorOffsetParam = new SqlParameter("@ExteriorOffset", SqlDbType.Float);
				_ExteriorOffsetParam.Value = obj.ExteriorOffset;
				SqlParameter _InteriorOffsetParam = new SqlParameter("@InteriorOffset", SqlDbType.Float);
				_InteriorOffsetParam.Value = obj.InteriorOffset;
				SqlParameter _InternalOffsetParam = new SqlParameter("@InternalOffset", SqlDbType.Float);
				_InternalOffsetParam.Value = obj.InternalOffset;
				SqlParameter _LightSpeedOffsetHeadParam = new SqlParameter("@LightSpeedOffsetHead", SqlDbType.Float);
				_LightSpeedOffsetHeadParam.Value = obj.LightSpeedOffsetHead;
				SqlParameter _LightSpeedOffsetSideParam = new SqlParameter("@LightSpeedOffsetSide", SqlDbType.Float);
				_LightSpeedOffsetSideParam.Value = obj.LightSpeedOffsetSide;
				SqlParameter _MinDistanceParam = new SqlParameter("@MinDistance", SqlDbType.Float);
				_MinDistanceParam.Value = obj.MinDistance;
				SqlParameter _TDLParam = new SqlParameter("@TDL", SqlDbType.Int);
				_TDLParam.Value = obj.TDL;
				SqlParameter _MonikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_MonikerParam.Value = obj.Moniker;
				SqlParameter _GrilleAppOrderParam = new SqlParameter("@GrilleAppOrder", SqlDbType.Int);
				_GrilleAppOrderParam.Value = obj.GrilleAppOrder;
				// OldGAI locates the row, which allows the GAI key itself to be renamed.
				SqlParameter _OldGAIParam = new SqlParameter("@OldGAI", SqlDbType.Int);
				_OldGAIParam.Value = obj.OldGAI;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrilleApp", _GAIParam, _DisplayNameParam, _BarThicknessParam, _ExteriorOffsetParam, _InteriorOffsetParam, _InternalOffsetParam, _LightSpeedOffsetHeadParam, _LightSpeedOffsetSideParam, _MinDistanceParam, _TDLParam, _MonikerParam, _GrilleAppOrderParam, _OldGAIParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrilleApp failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Gets the list of GrilleApp rows
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		private DataSet GetGrilleApp(string connectionString, string userName)
		{
			String sSql = @" select GAI, DisplayName, BarThickness, MinDistance, LightSpeedOffsetHead, LightSpeedOffsetSide, InteriorOffset, InternalOffset, ExteriorOffset, TDL, GrilleAppOrder, Moniker
							from GrilleApp 
							order by GAI";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleApp (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleApp failed. (" + userName + ")");
			}

			return ds;			
		}

		/// <summary>
		/// Gets the GrilleApp's project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <returns>The GrilleApp's project</returns>
		private string GetGrilleAppProject(string connectionString, string userName, string sMoniker)
		{
			String sSql = "Select project from grilleapp where moniker = @Moniker";
			string sProjectResult = "";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleAppProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				sProjectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleAppProject failed. (" + userName + ")");
			}

			return sProjectResult;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetGrilleAppProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <param name="originalSize">The GrilleApp's project size</param>
		/// <returns>Compressed GrilleApp project</returns>
		public byte[] GetGrilleAppProjectZip(string connectionString, string userName, string sMoniker, ref int originalSize)
		{
			string sProject = GetGrilleAppProject(connectionString, userName, sMoniker);
			return m_pZipManager.CompressString(sProject, ref originalSize);
		}

		/// <summary>
		/// Gets the GrilleApp's script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <returns>The GrilleApp's script</returns>
		private string GetGrilleAppScript(string connectionString, string userName, string sMoniker)
		{
			String sSql = "Select script from grilleapp where moniker = @Moniker";
			string sScriptResult = "";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleAppScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				sScriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleAppScript failed. (" + userName + ")");
			}

			return sScriptResult;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetGrilleAppScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <param name="originalSize">The GrilleApp's script size</param>
		/// <returns>Compressed GrilleApp script</returns>
		public byte[] GetGrilleAppScriptZip(string connectionString, string userName, string sMoniker, ref int originalSize)
		{
			string sScript = GetGrilleAppScript(connectionString, userName, sMoniker);
			return m_pZipManager.CompressString(sScript, ref originalSize);
		}

		/// <summary>
		/// Gets the GrilleApp row with a given GAI
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="nGAI">The GAI to search for</param>
		/// <returns>The result set as a dataset</returns>
		private DataSet GetGrilleAppByGAI(string connectionString, string userName, int nGAI)
		{
			// GAI is an int, so formatting it into the text yields only digits.
			string sSql = String.Format(@"select Script, Moniker, Project
											from GrilleApp where GAI = {0}", nGAI);
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleAppByGAI (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleAppByGAI failed. (" + userName + ")");
			}

			return ds;
		}

		/// <summary>
		/// returns the zipped results of a call to GetGrilleAppByGAI()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="nGAI">The GAI to search for</param>
		/// <returns>Compressed DataSetObj representing a table of GrilleApp</returns>
		public DataSetObj GetGrilleAppByGAIZip(string connectionString, string userName, int nGAI)
		{
			DataSet ds = GetGrilleAppByGAI(connectionString, userName, nGAI);

			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// returns the zipped results of a call to GetGrilleApp()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing a list of grilleapp</returns>
		public DataSetObj GetGrilleAppZip(string connectionString, string userName)
		{
			DataSet ds = GetGrilleApp(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}
	
		/// <summary>
		/// Updates a GrilleApp project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sProject">GrilleApp project encoded as a string</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode GrilleApp project data before calling
		/// </remarks>
		private int UpdateGrilleAppProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrilleAppProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrilleAppProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrilleAppProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates a GrilleApp script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sScript">GrilleApp script encoded as a string</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode GrilleApp script data before calling
		/// </remarks>
		private int UpdateGrilleAppScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrilleAppScript (" + userName + ")");
				string dbScript = GetGrilleAppScript(connectionString, userName, sMoniker);
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrilleAppScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateGrilleAppScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrilleAppScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Updates a GrilleApp project with compressed project data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed GrilleApp project</param>
		/// <param name="originalsize">The original uncompressed GrilleApp project size</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateGrilleAppProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateGrilleAppProject(connectionString, userName, ret, sMoniker);
		}	

		/// <summary>
		/// Updates a GrilleApp script with compressed script data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed GrilleApp script</param>
		/// <param name="originalsize">The original uncompressed GrilleApp script size</param>
		/// <param name="sMoniker">The moniker of the GrilleApp</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateGrilleAppScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateGrilleAppScript(connectionString, userName, ret, sMoniker);
		}	

		/// <summary>
		/// Deletes a surround GrilleApp Row with a given GAI
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="nGAI">The GAI of the GrilleApp row to delete</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int DeleteGrilleApp(string connectionString, string userName, int nGAI)
		{
			int nResult = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("DeleteGrilleApp (" + userName + ")");
				SqlParameter _GAIParam = new SqlParameter("@GAI", SqlDbType.Int);
				_GAIParam.Value = nGAI;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "DeleteGrilleApp", _GAIParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | DeleteGrilleApp failed (" + userName + ")");
			}
				
			return nResult;
        }

		/// <summary>
		/// Deletes a GrilleAppQuestion Row with a given QuestionID
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="questionId">The Guid of the question row to delete</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int DeleteGrilleAppQuestion(string connectionString, string userName, System.Guid questionId)
		{
			int nResult = -1;

			try
			{
				SqlParameter _GAIParam = new SqlParameter("@QuestionID", SqlDbType.UniqueIdentifier);
				_GAIParam.Value = questionId;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "DeleteGrilleAppQuestion", _GAIParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | DeleteGrilleAppQuestion sfailed (" + userName + ")");
			}
				
			return nResult;
        }
		#endregion

		#region Configurators Table methods
		/// <summary>
		/// Gets the user preferences from the configurators table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="configuratorID">The configurators id</param>
		/// <returns>A string containing the users preference</returns>
		private string GetConfiguratorsPreferences(string connectionString, string userName, System.Guid configuratorID)
		{
			String sSql = string.Empty;
			String configuratorsResult = string.Empty;

			// The Guid formats as its standard hyphenated text inside the quotes.
			sSql = string.Format("select Preferences from Configurators where ConfiguratorID = '{0}'", configuratorID);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetConfiguratorsPreferences (" + userName + ")");
				configuratorsResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetConfiguratorsPreferences failed (" + userName + ")");
			}

			return configuratorsResult;			
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetConfiguratorsPreferences()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="configuratorID">The configurator id</param>
		/// <param name="dataSize">The size of the script before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed configuratorsPreferences represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetConfiguratorsPreferencesZip(string connectionString, string userName, System.Guid configuratorID, ref int dataSize)
		{
			return m_pZipManager.CompressString(GetConfiguratorsPreferences(connectionString, userName, configuratorID), ref dataSize);
		}			

		/// <summary>
		/// Gets the configurators global changes property page result
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="configuratorID">the configurators id</param>
		/// <returns>A string containing the global change information</returns>
		private string GetConfiguratorsGlobalChanges(string connectionString, string userName, System.Guid configuratorID)
		{
			String sSql = string.Empty;
			String globalChangesResult = string.Empty;

			sSql = string.Format("select GlobalChanges from Configurators where ConfiguratorID = '{0}'", configuratorID);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetConfiguratorsGlobalChanges (" + userName + ")");
				globalChangesResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetConfiguratorsGlobalChanges failed (" + userName + ")");
			}

			return globalChangesResult;			
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetConfiguratorsGlobalChanges()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="configuratorID">The Id</param>
		/// <param name="dataSize">The size of the script before compression, used to
		/// fascilitate decompression</param>
		/// <returns>Compressed configurators global charges represented as a byte array</returns>
		/// <remarks>Byte data is compressed by method m_pZipManager.CompressString()</remarks>
		public byte[] GetConfiguratorsGlobalChangesZip(string connectionString, string userName, System.Guid configuratorID, ref int dataSize)
		{
			return m_pZipManager.CompressString(GetConfiguratorsGlobalChanges(connectionString, userName, configuratorID), ref dataSize);
		}
		#endregion

		#region GetQuestions and GetAnswers Database
		/// <summary>
		/// Gets all question properties
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A dataset containin all question properties</returns>
		private DataSet GetAllQuestions(string connectionString, string userName)
		{	
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetAllQuestions (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "GetAllQuestions");
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetAllQuestions failed (" + userName + ")");
			}

			return ds;			
		}	

		/// <summary>
		/// Gets a zipped dataset containing all quesiton properties
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A compressed dataset containing all question properties</returns>
		public DataSetObj GetAllQuestionsZip(string connectionString, string userName)
		{
			return m_pZipManager.CompressDataSet(GetAllQuestions(connectionString, userName));
		}

		/// <summary>
		/// Gets all answer properties
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A dataset containing all answer properties</returns>
		private DataSet GetAllAnswers(string connectionString, string userName)
		{	
			DataSet ds = null;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetAllAnswers (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "GetAllAnswers");
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetAllAnswers failed (" + userName + ")");
			}

			return ds;			
		}	

		/// <summary>
		/// Gets a zipped dataset containing all answer properties
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A compressed dataset containing all answer properties</returns>
		public DataSetObj GetAllAnswersZip(string connectionString, string userName)
		{
			return m_pZipManager.CompressDataSet(GetAllAnswers(connectionString, userName));
		}
		#endregion

		#region UpdateDB methods
		/// <summary>
		/// Updates the users preferences in the dtabase
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="pre">The users preferences encoded as a string</param>
		/// <param name="configuratorID">The configurator id</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateConfiguratorsPreferences(string connectionString, string userName, string pre, System.Guid configuratorID)
		{
			int nResult = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateConfiguratorsPreferences (" + userName + ")");
				SqlParameter _preferencesParam = new SqlParameter("@Preferences", SqlDbType.Text);
				_preferencesParam.Value = pre;
				SqlParameter _configuratorIDParam = new SqlParameter("@ConfiguratorID", SqlDbType.UniqueIdentifier);
				_configuratorIDParam.Value = configuratorID;

				// 0 is returned if the call throws.
				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, 
					"UpdateConfiguratorsPreferences", _preferencesParam, _configuratorIDParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateConfiguratorsPreferences failed. (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates the configurators global changes property page result in the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="glo">The global changes of the configurator encoded as a string</param>
		/// <param name="configuratorID">The configurator id</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateConfiguratorsGlobalChanges(string connectionString, string userName, string glo, System.Guid configuratorID)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateConfiguratorsGlobalChanges (" + userName + ")");
				SqlParameter _globalChangesParam = new SqlParameter("@GlobalChanges", SqlDbType.Text);
				_globalChangesParam.Value = glo;
				SqlParameter _configuratorIDParam = new SqlParameter("@ConfiguratorID", SqlDbType.UniqueIdentifier);
				_configuratorIDParam.Value = configuratorID;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, 
					"UpdateConfiguratorsGlobalChanges",  _globalChangesParam, _configuratorIDParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateConfiguratorsGlobalChanges failed. (" + userName + ")");
			}
				
			return nResult; 
		}

		/// <summary>
		/// Updates all users last updated field in Users table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateAllUsersLastUpdated(string connectionString, string userName)
		{
			int nResult = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateAllUsersLastUpdated (" + userName + ")");
				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateAllUsersLastUpdated");
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateAllUsersLastUpdated failed. (" + userName + ")");
			}
				
			return nResult;
		}
		#endregion

		#region Zip DBUpdate methods
		/// <summary>
		/// Updates the configurators global changes page using compressed global change data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed global change</param>
		/// <param name="configuratorID">The configurator id</param>
		/// <param name="dataSize">The original uncompressed global changes size</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateConfiguratorsGlobalChangesZip(string connectionString, string userName, byte[] input, System.Guid configuratorID, int dataSize)
		{
			string ret = m_pZipManager.DecompressString(input, dataSize);
			int qResult = UpdateConfiguratorsGlobalChanges(connectionString, userName, ret, configuratorID);

			// Every user is marked as updated after a successful change. A failure there does not
			// alter the returned result.
			if (qResult > 0)
				UpdateAllUsersLastUpdated(connectionString, userName);

			return qResult;
		}
		
		/// <summary>
		/// Updates the configurators user preferences property page results using
		/// compressed user preference data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed preferences</param>
		/// <param name="configuratorID">The configurator id</param>
		/// <param name="dataSize">The original uncompressed preferences data size</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateConfiguratorsPreferencesZip(string connectionString, string userName, byte[] input, System.Guid configuratorID, int dataSize)
		{
			string ret = m_pZipManager.DecompressString(input, dataSize);
			int qResult = UpdateConfiguratorsPreferences(connectionString, userName, ret, configuratorID);

			// The same rule applies to preferences, so clients reload them after a change.
			if (qResult > 0)
				UpdateAllUsersLastUpdated(connectionString, userName);

			return qResult;
		}
		#endregion

		#region GrillePattern Table methods
		/// <summary>
		/// Gets the list of GrillePattern rows
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		public DataSet GetGrillePattern(string connectionString, string userName)
		{
			String sSql = "select GPI, DisplayName, GrillePatternOrder from GrillePattern order by GPI";
			DataSet ds = null;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrillePattern (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrillePattern failed. (" + userName + ")");
			}

			return ds;			
		}

		/// <summary>
		/// Updates a row with GrillePattern info
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The GrillePattern data object</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int UpdateGrillePattern(string connectionString, string userName, GrillePatternObj obj)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrillePattern (" + userName + ")");
				SqlParameter _GPIParam = new SqlParameter("@GPI", SqlDbType.Int);
				_GPIParam.Value = obj.GPI;
				// OldGPI locates the row, so the GPI itself may change.
				SqlParameter _OldGPIParam = new SqlParameter("@OldGPI", SqlDbType.Int);
				_OldGPIParam.Value = obj.OldGPI;
				SqlParameter _DisplayNameParam = new SqlParameter("@DisplayName", SqlDbType.VarChar, 50);
				_DisplayNameParam.Value = obj.DisplayName;
				SqlParameter _MonikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_MonikerParam.Value = obj.Moniker;
				SqlParameter _GrillePatternOrder = new SqlParameter("@GrillePatternOrder", SqlDbType.Int);
				_GrillePatternOrder.Value = obj.GrillePatternOrder;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrillePattern", _GPIParam, _OldGPIParam, _DisplayNameParam, _MonikerParam, _GrillePatternOrder);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrillePattern failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Adds a new GrillePattern row to the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The GrillePattern data object</param>
		/// <returns>1 is success; -1 if failure</returns>
		public int AddGrillePattern(string connectionString, string userName, GrillePatternObj obj)
		{
			int nResult = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("AddGrillePattern (" + userName + ")");
				SqlParameter _GPIParam = new SqlParameter("@GPI", SqlDbType.Int);
				_GPIParam.Value = obj.GPI;
				SqlParameter _DisplayNameParam = new SqlParameter("@DisplayName", SqlDbType.VarChar, 50);
				_DisplayNameParam.Value = obj.DisplayName;
				SqlParameter _MonikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_MonikerParam.Value = obj.Moniker;
				SqlParameter _GrillePatternOrderParam = new SqlParameter("@GrillePatternOrder", SqlDbType.Int);
				_GrillePatternOrderParam.Value = obj.GrillePatternOrder;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "AddGrillePattern", _GPIParam, _DisplayNameParam, _MonikerParam, _GrillePatternOrderParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | AddGrillePattern failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Gets the script of a GrillePattern
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrillePattern moniker to search for</param>
		/// <returns>The script</returns>
		private string GetGrillePatternScript(string connectionString, string userName, string sMoniker)
		{
			String sSql = "select script from GrillePattern where Moniker=@Moniker";
			string sResult = string.Empty;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrillePatternScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				sResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrillePatternScript failed. (" + userName + ")");
			}

			return sResult;
		}

		/// <summary>
		/// Gets the project of a GrillePattern
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrillePattern moniker to search for</param>
		/// <returns>The project</returns>
		private string GetGrillePatternProject(string connectionString, string userName, string sMoniker)
		{
			String sSql = "select project from GrillePattern where Moniker=@Moniker";
			string sResult = string.Empty;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrillePatternProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				sResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrillePatternProject failed. (" + userName + ")");
			}

			return sResult;
		}

		/// <summary>
		/// returns the zipped results of a call to GetGrillePatternScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrillePattern moniker to search for</param>
		/// <param name="dataSize">The GrillePattern's script size</param>
		/// <returns>Compressed GrillePattern script</returns>
		public byte[] GetGrillePatternScriptZip(string connectionString, string userName, string sMoniker, ref int dataSize)
		{
			string project = GetGrillePatternScript(connectionString, userName, sMoniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// returns the zipped results of a call to GetGrillePatternProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrillePattern moniker to search for</param>
		/// <param name="dataSize">The GrillePattern's project size</param>
		/// <returns>Compressed GrillePattern project</returns>
		public byte[] GetGrillePatternProjectZip(string connectionString, string userName, string sMoniker, ref int dataSize)
		{
			string project = GetGrillePatternProject(connectionString, userName, sMoniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Gets the length of the GrillePattern script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="nGPI">The GrillePattern GPI to search for</param>
		/// <returns>
		/// The length of the GrillePattern script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetGrillePatternScriptLen(string connectionString, string userName, int nGPI)
		{
			// nGPI is an int, so only digits enter the statement. A missing row gives 0.
			String sSql = String.Format("select Len(Cast(script as char))  from GrillePattern where GPI={0}", nGPI);
			int len = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrillePatternScriptLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrillePatternScriptLen failed. (" + userName + ")");
			}

			return len;
		}

		/// <summary>
		/// Gets the length of the GrillePattern project parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="nGPI">The GrillePattern GPI to search for</param>
		/// <returns>
		/// The length of the GrillePattern project as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetGrillePatternProjectLen(string connectionString, string userName, int nGPI)
		{
			String sSql = String.Format("select Len(Cast(project as char))  from GrillePattern where GPI={0}", nGPI);
			int len = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrillePatternProjectLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrillePatternProjectLen failed. (" + userName + ")");
			}

			return len;
		}

		/// <summary>
		/// Updates a GrillePattern project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sProject">GrillePattern project encoded as a string</param>
		/// <param name="sMoniker">The moniker of the GrillePattern</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode GrillePattern project data before calling
		/// </remarks>
		private int UpdateGrillePatternProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrillePatternProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrillePatternProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrillePatternProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Updates a GrillePattern script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sScript">GrillePattern script encoded as a string</param>
		/// <param name="sMoniker">The moniker of the GrillePattern</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		/// <remarks>
		/// Caller must encode script data before calling
		/// </remarks>
		private int UpdateGrillePatternScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrillePatternScript (" + userName + ")");
				string dbScript = GetGrillePatternScript(connectionString, userName, sMoniker);

				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrillePatternScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateGrillePatternScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrillePatternScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Updates a GrillePattern project with compressed project data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed GrillePattern project</param>
		/// <param name="originalsize">The original uncompressed GrillePattern project size</param>
		/// <param name="sMoniker">The moniker of the GrillePattern</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateGrillePatternProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateGrillePatternProject(connectionString, userName, ret, sMoniker);
		}	

		/// <summary>
		/// Updates a GrillePattern script with compressed script data
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="input">The new compressed GrillePattern script</param>
		/// <param name="originalsize">The original uncompressed GrillePattern script size</param>
		/// <param name="sMoniker">The moniker of the GrillePattern</param>
		/// <returns>
		/// Returns 1 indicating the call was a success;
		/// returns -1 indicating the call was a failure
		/// </returns>
		public int UpdateGrillePatternScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateGrillePatternScript(connectionString, userName, ret, sMoniker);
		}	
		#endregion

		#region GrilleEngine Table methods
		/// <summary>
		/// Create a new Grille Engine Object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sMoniker">The moniker for the new grille engine object</param>
		/// <returns>The GEI (or ID) of the new grille engine object</returns>
		public int CreateGrilleEngine(string connectionString, string userName, string sMoniker)
		{
			int result = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("CreateGrilleEngine (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				result = System.Convert.ToInt32(ZALDETIAShared.Data.SqlHelper.ExecuteNonQueryReturn(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "CreateGrilleEngine", _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | CreateGrilleEngine failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Gets the moniker of the grille engine object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <returns>The grille engine moniker</returns>
		public string GetGrilleEngineMoniker(string connectionString, string userName)
		{
			String sSql = "Select Moniker from GrilleEngine";
			string sResult = string.Empty;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleEngineMoniker (" + userName + ")");
				sResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleEngineMoniker failed (" + userName + ")");
			}

			return sResult;
		}

		/// <summary>
		/// Gets the script of the GrilleEngine
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrilleEngine moniker to search for</param>
		/// <returns>The script as a string</returns>
		private string GetGrilleEngineScript(string connectionString, string userName, string sMoniker)
		{
			string sSql = "select script from GrilleEngine where Moniker=@Moniker";
			string sScriptResult = string.Empty;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleEngineScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				sScriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleEngineScript failed. (" + userName + ")");
			}

			return sScriptResult;
		}

		/// <summary>
		/// Gets the project of the GrilleEngine
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrilleEngine moniker to search for</param>
		/// <returns>The project as a string</returns>
		private string GetGrilleEngineProject(string connectionString, string userName, string sMoniker)
		{
			string sSql = "select project from GrilleEngine where Moniker=@Moniker";
			string sProjectResult = string.Empty;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleEngineProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				sProjectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleEngineProject failed. (" + userName + ")");
			}

			return sProjectResult;
		}

		/// <summary>
		/// Get the compressed version of the results of a call to GetGrilleEngineScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrilleEngine moniker to search for</param>
		/// <param name="dataSize">The GrilleEngine's script size</param>
		/// <returns>Compressed GrilleEngine script</returns>
		public byte[] GetGrilleEngineScriptZip(string connectionString, string userName, string sMoniker, ref int dataSize)
		{
			string project = GetGrilleEngineScript(connectionString, userName, sMoniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Get the compressed version of the results of a call to GetGrilleEngineProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="sMoniker">The GrilleEngine moniker to search for</param>
		/// <param name="dataSize">The GrilleEngine's project size</param>
		/// <returns>Compressed GrilleEngine project</returns>
		public byte[] GetGrilleEngineProjectZip(string connectionString, string userName, string sMoniker, ref int dataSize)
		{
			string project = GetGrilleEngineProject(connectionString, userName, sMoniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Get the length of the script string from the GrilleEngine table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sMoniker">Needed to remain generic, but should be "com.asicode://grilleengine/current"</param>
		/// <returns>The length of the script string in the database</returns>
		public int GetGrilleEngineScriptLen(string connectionString, string userName, string sMoniker)
		{
			// A null moniker is matched as an empty string, which normally finds no row and gives
			// 0.
			string sSql = "select Len(Cast(script as char))  from GrilleEngine where Moniker=@Moniker";
			int len = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleEngineScriptLen (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleEngineScriptLen failed. (" + userName + ")");
			}

			return len;
		}

		/// <summary>
		/// Get the length of the project string from the GrilleEngine table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sMoniker">The GrilleEngine moniker to search for</param>
		/// <returns>The length of the project string in the database</returns>
		public int GetGrilleEngineProjectLen(string connectionString, string userName, string sMoniker)
		{
			string sSql = "select Len(Cast(project as char))  from GrilleEngine where Moniker=@Moniker";
			int len = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetGrilleEngineProjectLen (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = sMoniker ?? String.Empty;
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetGrilleEngineProjectLen failed. (" + userName + ")");
			}

			return len;
		}

		/// <summary>
		/// Update the project column in the GrilleEngine table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sProject">The compressed project</param>
		/// <param name="sMoniker">Needed to remain generic, but should be "com.asicode://grilleengine/current"</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		/// <remarks>Caller must encode project data before calling</remarks>
		private int UpdateGrilleEngineProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrilleEngineProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrilleEngineProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrilleEngineProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Update the script column in the GrilleEngine table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sScript">The compressed script</param>
		/// <param name="sMoniker">Needed to remain generic, but should be "com.asicode://grilleengine/current"</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		/// <remarks>Caller must encode script data before calling</remarks>
		private int UpdateGrilleEngineScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateGrilleEngineScript (" + userName + ")");
				string dbScript = GetGrilleEngineScript(connectionString, userName, sMoniker);

				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateGrilleEngineScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateGrilleEngineScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateGrilleEngineScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Again, this method simply updates the project column value of the GrilleEngine table, but
		/// take a compressed input
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="input">The project information in a compressed byte array</param>
		/// <param name="originalsize">The original size of the input array</param>
		/// <param name="sMoniker">Needed to remain generic, but should be "com.asicode://grilleengine/current"</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		public int UpdateGrilleEngineProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateGrilleEngineProject(connectionString, userName, ret, sMoniker);
		}	

		/// <summary>
		/// Again, this method simply updates the script column value of the GrilleEngine table, but
		/// take a compressed input
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="input">The script information in a compressed byte array</param>
		/// <param name="originalsize">The original size of the input array</param>
		/// <param name="sMoniker">Needed to remain generic, but should be "com.asicode://grilleengine/current"</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		public int UpdateGrilleEngineScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateGrilleEngineScript(connectionString, userName, ret, sMoniker);
		}	
		#endregion

		#region Tree table methods
		/// <summary>
		/// Gets all rows of the tree table, ordered by TreeOrder
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		public DataSet GetAllTrees(string connectionString, string userName)
		{
			DataSet table = null;
			string sql = @"select [id], [name], [parent], [icon], [TreeOrder], [Tag] 
			from [tree] order by TreeOrder";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetAllTrees (" + userName + ")");
				table = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetAllTrees failed (" + userName + ")");
			}

			return table;
		}

		/// <summary>
		/// returns the zipped results of a call to GetAllTrees()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing the tree table</returns>
		public DataSetObj GetAllTreesZip(string connectionString, string userName)
		{
			DataSet ds = GetAllTrees(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// Inserts a tree node and returns the procedure's first result column, which is the new id
		/// when one is returned. NULL or a failure gives 0.
		/// </summary>
		public int AddTree(string connectionString, string userName, TreeObj obj)
		{
			int nResult = 0;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("AddTree (" + userName + ")");
				SqlParameter _PARENTParam = new SqlParameter("@PARENT", SqlDbType.Int);
				_PARENTParam.Value = obj.PARENT;
				SqlParameter _NAMEParam = new SqlParameter("@NAME", SqlDbType.VarChar, 254);
				_NAMEParam.Value = obj.NAME;
				SqlParameter _TreeOrderParam = new SqlParameter("@TreeOrder", SqlDbType.Int);
				_TreeOrderParam.Value = obj.TreeOrder;
				SqlParameter _TagParam = new SqlParameter("@Tag", SqlDbType.Text);
				// Tag is sent as Text so its length is not capped the way NAME is at 254.
				_TagParam.Value = obj.Tag;				

				nResult = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "AddTree", _PARENTParam, _NAMEParam, _TreeOrderParam, _TagParam), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | AddTree failed (" + userName + ")");
			}

			return nResult;
        }
		#endregion

		#region Parametrics table methods
		/// <summary>
		/// Gets the list of parametrics objects
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		private DataSet GetParametrics(string connectionString, string userName)
		{
			String sSql = "select [ID], [Name], [Description], [Class], [LockID] from Parametrics";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParametrics (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParametrics failed (" + userName + ")");
			}

			return ds;		
		}

		/// <summary>
		/// Gets the zipped version of the results of a call to GetParametrics()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing table of parametrics</returns>
		public DataSetObj GetParametricsZip(string connectionString, string userName)
		{
			DataSet ds = GetParametrics(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}
		
		/// <summary>
		/// Adds a new parametrics object to the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The parametrics data object</param>
		/// <returns>The number of rows affected</returns>
		public int AddParametrics(string connectionString, string userName, ParametricsObj obj)
		{
			int nResult = 0;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("AddParametrics (" + userName + ")");
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				_IDParam.Value = obj.ID;
				SqlParameter _NameParam = new SqlParameter("@Name", SqlDbType.VarChar, 50);
				_NameParam.Value = obj.Name;
				SqlParameter _DescParam = new SqlParameter("@Description", SqlDbType.VarChar, 200);
				_DescParam.Value = obj.Description;
				SqlParameter _ScriptParam = new SqlParameter("@Script", SqlDbType.Text);
				_ScriptParam.Value = obj.Script;
				SqlParameter _MonikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_MonikerParam.Value = obj.Moniker;
				SqlParameter _ClassParam = new SqlParameter("@Class", SqlDbType.VarChar, 50);
				_ClassParam.Value = obj.ParametricsClass;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "AddParametrics", _IDParam, _NameParam, _DescParam, _ScriptParam, _MonikerParam, _ClassParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | AddParametrics failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Updates the name and description of a parametrics object
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="obj">The parametrics data object</param>
		/// <returns>The number of rows affected</returns>
		public int UpdateParametrics(string connectionString, string userName, ParametricsObj obj)
		{
			int nResult = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateParametrics (" + userName + ")");
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				_IDParam.Value = obj.ID;
				SqlParameter _NameParam = new SqlParameter("@Name", SqlDbType.VarChar, 50);
				_NameParam.Value = obj.Name;
				SqlParameter _DescParam = new SqlParameter("@Description", SqlDbType.VarChar, 200);
				_DescParam.Value = obj.Description;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateParametrics", _IDParam, _NameParam, _DescParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateParametrics failed. (" + userName + ")");
			}

			return nResult;
		}

		/// <summary>
		/// Returns the parametrics object moniker
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The ParmetricsID</param>
		/// <returns>The parametrics object moniker as a string</returns>
		public string GetParametricsMoniker(string connectionString, string userName, int id)
		{
			String monikerResult = "";
			String sSql = string.Format("select Moniker from Parametrics where id={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsMoniker (" + userName + ")");
				monikerResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsMoniker failed (" + userName + ")");
			}
			return monikerResult;			
		}

		/// <summary>
		/// Returns the parametrics object script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The doc type moniker</param>
		/// <returns>The parametrics object script as a string</returns>
		public string GetParametricsScript(string connectionString, string userName, string moniker)
		{
			String scriptResult = "";
			String sSql = "select script from Parametrics where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsScript failed (" + userName + ")");
			}

			return scriptResult;
		}

		/// <summary>
		/// Returns the parametrics object project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The doc type moniker</param>
		/// <returns>The parametrics object project as a string</returns>
		public string GetParametricsProject(string connectionString, string userName, string moniker)
		{
			String projectResult = "";
			String sSql = "select project from Parametrics where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetParametricsScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The object moniker to search for</param>
		/// <param name="dataSize">The parametrics object's script size</param>
		/// <returns>Compressed parametrics object script</returns>
		public byte[] GetParametricsScriptZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string script = GetParametricsScript(connectionString, userName, moniker);
			return m_pZipManager.CompressString(script, ref dataSize);
		}

		/// <summary>
		/// returns the zipped results of a call to GetParametricsProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The object moniker to search for</param>
		/// <param name="dataSize">The object's project size</param>
		/// <returns>Compressed parametrics object project</returns>
		public byte[] GetParametricsProjectZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string project = GetParametricsProject(connectionString, userName, moniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Gets the length of the parametrics script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The parametrics ID to search for</param>
		/// <returns>
		/// The length of the Parametrics script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetParametricsScriptLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(script as char)) from Parametrics where id={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsScriptLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsScriptLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Gets the length of the parametrics poject parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The parametrics ID to search for</param>
		/// <returns>
		/// The length of the Parametrics project as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetParametricsProjectLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(project as char)) from Parametrics where id={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsProjectLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsProjectLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Writes the project of the Parametrics row that matches the moniker. The caller must
		/// encode the data first.
		/// </summary>
		private int UpdateParametricsProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateParametricsProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateParametricsProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateParametricsProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// The write is skipped and 1 is returned when the stored script equals the input after
		/// trimming.
		/// </summary>
		private int UpdateParametricsScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateParametricsScript (" + userName + ")");
				string dbScript = GetParametricsScript(connectionString, userName, sMoniker);
				
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateParametricsScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateParametricsScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateParametricsScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Decompresses with the client-supplied size, then stores the project.
		/// </summary>
		public int UpdateParametricsProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateParametricsProject(connectionString, userName, ret, sMoniker);
		}	

		public int UpdateParametricsScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateParametricsScript(connectionString, userName, ret, sMoniker);
		}	
		#endregion

		#region Wrapping table methods
		/// <summary>
		/// Returns the wrapping object moniker
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The WrapID</param>
		/// <returns>The wrapping object moniker as a string</returns>
		public string GetWrappingMoniker(string connectionString, string userName, int id)
		{
			String monikerResult = "";
			// The Wrapping getters reuse the Parametrics log labels, so these entries show up
			// under those names in the log.
			String sSql = string.Format("select Moniker from Wrapping where wrapID={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsMoniker (" + userName + ")");
				monikerResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsMoniker failed (" + userName + ")");
			}
			return monikerResult;			
		}

		/// <summary>
		/// Returns the wrapping object script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The wrapping moniker</param>
		/// <returns>The wrapping object script as a string</returns>
		public string GetWrappingScript(string connectionString, string userName, string moniker)
		{
			String scriptResult = "";
			String sSql = "select script from Wrapping where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsScript failed (" + userName + ")");
			}

			return scriptResult;
		}

		/// <summary>
		/// Returns the wrapping object project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The wrapping moniker</param>
		/// <returns>The wrapping object project as a string</returns>
		public string GetWrappingProject(string connectionString, string userName, string moniker)
		{
			String projectResult = "";
			String sSql = "select project from Wrapping where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetWrappingScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The object moniker to search for</param>
		/// <param name="dataSize">The wrapping object's script size</param>
		/// <returns>Compressed wrapping object script</returns>
		public byte[] GetWrappingScriptZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string script = GetWrappingScript(connectionString, userName, moniker);
			return m_pZipManager.CompressString(script, ref dataSize);
		}

		/// <summary>
		/// returns the zipped results of a call to GetWrappingProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The object moniker to search for</param>
		/// <param name="dataSize">The object's project size</param>
		/// <returns>Compressed wrapping object project</returns>
		public byte[] GetWrappingProjectZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string project = GetWrappingProject(connectionString, userName, moniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Gets the length of the wrapping script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The wrapping ID to search for</param>
		/// <returns>
		/// The length of the wrapping script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetWrappingScriptLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(script as char)) from Wrapping where wrapID={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsScriptLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsScriptLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Gets the length of the wrapping project parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The wrapping ID to search for</param>
		/// <returns>
		/// The length of the wrapping project as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetWrappingProjectLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(project as char)) from Wrapping where wrapID={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetParamatricsProjectLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetParamatricsProjectLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Writes the project of the Wrapping row that matches the moniker.
		/// </summary>
		private int UpdateWrappingProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWrappingProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWrappingProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWrappingProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// The write is skipped and 1 is returned when the stored script equals the input after
		/// trimming.
		/// </summary>
		private int UpdateWrappingScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWrappingScript (" + userName + ")");
				string dbScript = GetWrappingScript(connectionString, userName, sMoniker);
				
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWrappingScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateWrappingScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWrappingScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		public int UpdateWrappingProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWrappingProject(connectionString, userName, ret, sMoniker);
		}	

		public int UpdateWrappingScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWrappingScript(connectionString, userName, ret, sMoniker);
		}	
		#endregion

		#region EmailQueue Table methods
		/// <summary>
		/// Gets the contents of the EmailQueue Table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>A dataset containing the contents of the EmailQueue Table</returns>
		private DataSet GetEmailQueue(string connectionString, string userName)
		{
			// The left outer join keeps queue rows that have no line item. For those rows,
			// QuoteNumber and LineNumber are NULL. Otherwise LineNumber combines master and item
			// numbers, so 3 and 2 give "3 - 2".
			String sql = @"SELECT   Quotes.QuoteNumber, EmailQueue.Processed, EmailQueue.ProcessedDate, 
                                    EmailQueue.MessageFrom, EmailQueue.MessageTo, EmailQueue.MessageSubject, EmailQueue.MailPriority, 
                                    EmailQueue.Message, EmailQueue.Error, Cast(LineItemMaster.LineNumber as varchar)+' - ' + Cast(LineItems.LineNumber as varchar) As LineNumber
						   FROM     EmailQueue LEFT OUTER JOIN  Quotes INNER JOIN LineItemMaster ON Quotes.QuoteID = LineItemMaster.QuoteID INNER JOIN
										LineItems ON LineItemMaster.LineItemMasterID = LineItems.LineItemMasterID ON EmailQueue.LineItemID = LineItems.LineItemID
						   order by messagedate";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetEmailQueue (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetEmailQueue failed (" + userName + ")");
			}

			return ds;
		}

		/// <summary>
		/// Gets the zipped results of a call to GetEmailQueue()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing table EmailQueue</returns>
		public DataSetObj GetEmailQueueZip(string connectionString, string userName)
		{
			DataSet ds = GetEmailQueue(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}
		#endregion

        #region Non Configured Parts
        /// <summary>
        /// Gets the contents of the NonConfiguredParts Table
        /// </summary>
        /// <param name="connectionString">The connection string</param>
        /// <param name="userName">The username invoking the method</param>
        /// <returns>A dataset containing the contents of the NonConfiguredParts Table</returns>
        private DataSet GetNonConfiguredParts(string connectionString, string userName, string sNonConfiguredDatabase, string sBraberenDatabase)
        {
            // Both database names are bracketed so they can be used as three-part identifiers.
            // Items without a discount keep a NULL DiscountName because of the left join.
            string sql = string.Format(
				@"select [ID], ItemNumber, Class, {0}.dbo.items.[Description], Price, UOM, LeadTime, QuantityCanHaveDecimal, CanHaveLength, MinLength, MaxLength, LengthUOM, CanRoundLength, RoundLengthTo, DiscountName from {0}.dbo.items
				left outer join {1}.dbo.discounts on {1}.dbo.discounts.discountid = {0}.dbo.items.discountid order by class, itemnumber"
				, QuoteDatabaseName(sNonConfiguredDatabase)
                , QuoteDatabaseName(sBraberenDatabase));
            DataSet ds = null;

            try
            {
                if (m_CurrentLog == LogType.Verbose)
                    RemotingLog.WriteFile("GetNonConfiguredParts (" + userName + ")");
                ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sql);
            }
            catch (Exception ex)
            {
                RemotingLog.WriteFile(ex.Message + " | GetNonConfiguredParts failed. (" + userName + ")");
            }

            return ds;
        }

        /// <summary>
        /// Gets the zipped results of a call to GetNonConfiguredParts()
        /// </summary>
        /// <param name="connectionString">The connection string</param>
        /// <param name="userName">The username invoking the method</param>
        /// <returns>Compressed DataSetObj representing table NonConfiguredParts</returns>
        public DataSetObj GetNonConfiguredPartsZip(string connectionString, string userName, string sNonConfiguredDatabase, string sBraberenDatabase)
        {
            DataSet ds = GetNonConfiguredParts(connectionString, userName, sNonConfiguredDatabase, sBraberenDatabase);

            return m_pZipManager.CompressDataSet(ds);
        }
        #endregion

		#region WindowSets Table methods
		/// <summary>
		/// Gets the list of window sets
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		private DataSet GetWindowSet(string connectionString, string userName)
		{
			String sSql = @"select windowsetid, name
							from windowsets";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowSet (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowSet failed. (" + userName + ")");
			}

			return ds;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetWindowSet()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing a list of wtndowsets</returns>
		public DataSetObj GetWindowSetZip(string connectionString, string userName)
		{
			DataSet ds = GetWindowSet(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// Returns the WindowSet script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The WindowSets moniker</param>
		/// <returns>The WindowSet script</returns>
		public string GetWindowSetsScript(string connectionString, string userName, string moniker)
		{
			String scriptResult = "";
			String sSql = "select script from WindowSets where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowSetsScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowSetsScript failed (" + userName + ")");
			}

			return scriptResult;
		}

		/// <summary>
		/// Returns the WindowSet project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The WindowSet moniker</param>
		/// <returns>The WindowSet object project</returns>
		public string GetWindowSetsProject(string connectionString, string userName, string moniker)
		{
			String projectResult = "";
			String sSql = "select project from WindowSets where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowSetsProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowSetsProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetWindowSetsScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The WindowSet moniker</param>
		/// <param name="dataSize">The WindowSet object's script size</param>
		/// <returns>Compressed WindowSets script</returns>
		public byte[] GetWindowSetsScriptZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string script = GetWindowSetsScript(connectionString, userName, moniker);
			return m_pZipManager.CompressString(script, ref dataSize);
		}

		/// <summary>
		/// returns the zipped results of a call to GetWindowSetsProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The WindowSets moniker</param>
		/// <param name="dataSize">The WindowSets object's project size</param>
		/// <returns>Compressed WindowSets object project</returns>
		public byte[] GetWindowSetsProjectZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string project = GetWindowSetsProject(connectionString, userName, moniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Gets the length of the windowsets script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The WindowSets ID to search for</param>
		/// <returns>
		/// The length of the WindowSets script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetWindowSetsScriptLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(script as char)) from WindowSets where windowsetid={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowSetsScriptLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowSetsScriptLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Gets the length of the windowsets project parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The WindowSets ID to search for</param>
		/// <returns>
		/// The length of the WindowSets project as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetWindowSetsProjectLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(project as char)) from WindowSets where windowsetid={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowSetsProjectLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowSetsProjectLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Writes the project of the WindowSets row that matches the moniker.
		/// </summary>
		private int UpdateWindowSetsProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWindowSetsProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWindowSetsProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWindowSetsProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// The write is skipped and 1 is returned when the stored script equals the input after
		/// trimming.
		/// </summary>
		private int UpdateWindowSetsScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWindowSetsScript (" + userName + ")");
				string dbScript = GetWindowSetsScript(connectionString, userName, sMoniker);
				
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWindowSetsScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateWindowSetsScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWindowSetsScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		public int UpdateWindowSetsProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWindowSetsProject(connectionString, userName, ret, sMoniker);
		}	

		public int UpdateWindowSetsScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWindowSetsScript(connectionString, userName, ret, sMoniker);
		}
		#endregion

		#region Window Table methods
		/// <summary>
		/// Gets the list of windows
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		private DataSet GetWindows(string connectionString, string userName)
		{
			String sSql = @"select windowid, name
							from windows";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindows (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindows failed. (" + userName + ")");
			}

			return ds;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetWindows()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing a list of windows</returns>
		public DataSetObj GetWindowsZip(string connectionString, string userName)
		{
			DataSet ds = GetWindows(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// Gets the window with a given ID
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="windowId">The window ID</param>
		/// <returns>The result set as a dataset</returns>
		public DataSet GetWindowsById(string connectionString, string userName, int windowId)
		{
			// windowId is an int, so only digits are appended.
			String sSql = @"select WindowID, [Name], WrapID from windows where windowid = " + windowId;
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowsById (" + userName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowsById failed. (" + userName + ")");
			}

			return ds;			
		}

		/// <summary>
		/// Returns the window script
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The window moniker</param>
		/// <returns>The Window object script as a string</returns>
		public string GetWindowsScript(string connectionString, string userName, string moniker)
		{
			String scriptResult = "";
			String sSql = "select script from Windows where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowsScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowsScript failed (" + userName + ")");
			}

			return scriptResult;
		}

		/// <summary>
		/// Returns the Window object project
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The window moniker</param>
		/// <returns>The Window object project as a string</returns>
		public string GetWindowsProject(string connectionString, string userName, string moniker)
		{
			String projectResult = "";
			String sSql = "select project from Windows where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowsProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowsProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetWindowsScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The Window moniker</param>
		/// <param name="dataSize">The Window object's script size</param>
		/// <returns>Compressed Window script</returns>
		public byte[] GetWindowsScriptZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string script = GetWindowsScript(connectionString, userName, moniker);
			return m_pZipManager.CompressString(script, ref dataSize);
		}

		/// <summary>
		/// returns the zipped results of a call to GetWindowsProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The Window moniker</param>
		/// <param name="dataSize">The Window object's project size</param>
		/// <returns>Compressed Window object project</returns>
		public byte[] GetWindowsProjectZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string project = GetWindowsProject(connectionString, userName, moniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Gets the length of the window script parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The window ID to search for</param>
		/// <returns>
		/// The length of the window script as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetWindowsScriptLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(script as char)) from Windows where windowid={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowsScriptLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowsScriptLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Gets the length of the window project parameter
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="id">The window ID to search for</param>
		/// <returns>
		/// The length of the window project as an integer if call is successful;
		/// zero otherwise
		/// </returns>
		public int GetWindowsProjectLen(string connectionString, string userName, int id)
		{
			int len = 0;
			string sSql = string.Format("select Len(Cast(project as char)) from Windows where windowid={0}", id);

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowsProjectLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowsProjectLen failed (" + userName + ")");
			}

			return len;			
		}

		/// <summary>
		/// Writes the project of the Windows row that matches the moniker.
		/// </summary>
		private int UpdateWindowsProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWindowsProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWindowsProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWindowsProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// The write is skipped and 1 is returned when the stored script equals the input after
		/// trimming.
		/// </summary>
		private int UpdateWindowsScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWindowsScript (" + userName + ")");
				string dbScript = GetWindowsScript(connectionString, userName, sMoniker);
				
				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWindowsScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateWindowsScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWindowsScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		public int UpdateWindowsProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWindowsProject(connectionString, userName, ret, sMoniker);
		}

		public int UpdateWindowsScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWindowsScript(connectionString, userName, ret, sMoniker);
		}
		#endregion

		#region Trees Table methods
		/// <summary>
		/// Gets the tree rows, ordered by parent and TreeOrder
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>The result set as a dataset</returns>
		public DataSet GetTree(string connectionString, string userName)
		{
			// Ordering by parent, then TreeOrder, groups siblings together in display order.
			// GetAllTrees orders by TreeOrder alone and adds Tag.
			String sSql = @" select id, name, parent, icon, TreeOrder
							from tree 			
							order by parent, TreeOrder";
			DataSet table = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetTree (" + userName + ")");
				table = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(connectionString), CommandType.Text, sSql);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetTree failed. (" + userName + ")");
			}

			return table;			
		}

		/// <summary>
		/// returns the zipped results of a call to GetTree()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <returns>Compressed DataSetObj representing a list of tree</returns>
		public DataSetObj GetTreeZip(string connectionString, string userName)
		{
			DataSet ds = GetTree(connectionString, userName);

			return m_pZipManager.CompressDataSet(ds);
		}
		
		/// <summary>
		/// Returns every TreeToClient row compressed. A failed query passes null to
		/// CompressDataSet.
		/// </summary>
		public DataSetObj GetAlternateDescriptionsZip(string ConnString, string UserName)
		{
			DataSet ds = GetAlternateDescriptions(ConnString, UserName);
			return m_pZipManager.CompressDataSet(ds);
		}

		private DataSet GetAlternateDescriptions(string ConnString, string UserName)
		{
			string strSQL = "SELECT * FROM TreeToClient";
			DataSet ds = null;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetAlternateDescriptions (" + UserName + ")");
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(ConnString), CommandType.Text, strSQL);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetAlternateDescriptions failed (" + UserName + ")");
			}
			return ds;
		}

		/// <summary>
		/// Create a new window group in the database
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <returns>The ID of the window group</returns>
		public int CreateWindowGroup(string connectionString, string userName)
		{
			int result = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("CreateWindowGroup (" + userName + ")");
				SqlParameter _IDParam = new SqlParameter("@ID", SqlDbType.Int);
				// The id and moniker are fixed, so every call asks the procedure for the same
				// window group.
				_IDParam.Value = 1;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = "com.asicode://paradigmplus//WindowGroup";

				// The procedure's return value is taken as the group id. -1 remains if the call
				// throws.
				result = System.Convert.ToInt32(ZALDETIAShared.Data.SqlHelper.ExecuteNonQueryReturn(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "CreateWindowGroup", _IDParam, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | CreateWindowGroup failed (" + userName + ")");
			}
				
			return result;
		}

		/// <summary>
		/// Gets the script of a window group
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The Moniker to search for</param>
		/// <returns>The window group script</returns>
		public string GetWindowGroupScript(string connectionString, string userName, string moniker)
		{
			String scriptResult = "";
			String sSql = "select script from WindowGroup where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowGroupScript (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				scriptResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowGroupScript failed (" + userName + ")");
			}

			return scriptResult;
		}

		/// <summary>
		/// Gets the project of a window group
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The Moniker to search for</param>
		/// <returns>The window group project</returns>
		public string GetWindowGroupProject(string connectionString, string userName, string moniker)
		{
			String projectResult = "";
			String sSql = "select project from WindowGroup where moniker=@Moniker";

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowGroupProject (" + userName + ")");
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar);
				_monikerParam.Value = moniker ?? String.Empty;
				projectResult = ZALDETIAShared.Components.DataManager.ConvertToString(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql, _monikerParam));
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowGroupProject failed (" + userName + ")");
			}

			return projectResult;			
		}

		/// <summary>
		/// Get the compressed version of the results of a call to GetWindowGroupScript()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The window group moniker</param>
		/// <param name="dataSize">The window groups's script size</param>
		/// <returns>Compressed window group script</returns>
		public byte[] GetWindowGroupScriptZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string script = GetWindowGroupScript(connectionString, userName, moniker);
			return m_pZipManager.CompressString(script, ref dataSize);
		}

		/// <summary>
		/// Get the compressed version of the results of a call to GetWindowGroupProject()
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username invoking the method</param>
		/// <param name="moniker">The window group moniker</param>
		/// <param name="dataSize">The window group's project size</param>
		/// <returns>Compressed window group project</returns>
		public byte[] GetWindowGroupProjectZip(string connectionString, string userName, string moniker, ref int dataSize)
		{
			string project = GetWindowGroupProject(connectionString, userName, moniker);
			return m_pZipManager.CompressString(project, ref dataSize);
		}

		/// <summary>
		/// Get the length of the script string from the WindowGroup table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="id">The ID of the window group to access</param>
		/// <returns>The length of the script string in the database</returns>
		public int GetWindowGroupScriptLen(string connectionString, string userName, int id)
		{
			string sSql = string.Format("select Len(Cast(script as char)) from WindowGroup where id={0}", id);
			int len = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowGroupScriptLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowGroupScriptLen failed (" + userName + ")");
			}
			return len;
		}

		/// <summary>
		/// Get the length of the project string from the WindowGroup table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="id">The ID of the window group to access</param>
		/// <returns>The length of the project string in the database</returns>
		public int GetWindowGroupProjectLen(string connectionString, string userName, int id)
		{
			string sSql = string.Format("select Len(Cast(project as char)) from WindowGroup where id={0}", id);
			int len = 0;
			
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("GetWindowGroupProjectLen (" + userName + ")");
				len = ZALDETIAShared.Components.DataManager.ConvertToInteger(ZALDETIAShared.Data.SqlHelper.ExecuteScalar(DecryptionConnectionString(connectionString), CommandType.Text, sSql), 0);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWindowGroupProjectLen failed (" + userName + ")");
			}
			return len;
		}

		/// <summary>
		/// Update the project column in the WindowGroup table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sProject">The compressed project</param>
		/// <param name="sMoniker">The moniker</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		/// <remarks>Caller must encode project data before calling</remarks>
		private int UpdateWindowGroupProject(string connectionString, string userName, String sProject, string sMoniker)
		{
			int nResult = -1;
			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWindowGroupProject (" + userName + ")");
				SqlParameter _projectParam = new SqlParameter("@Project", SqlDbType.Text);
				_projectParam.Value = sProject;
				SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
				_monikerParam.Value = sMoniker;

				nResult = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWindowGroupProject", _projectParam, _monikerParam);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWindowGroupProject failed (" + userName + ")");
			}
				
			return nResult;
		}

		/// <summary>
		/// Update the script column in the WindowGroup table
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="sScript">The compressed script</param>
		/// <param name="sMoniker">The moniker</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		/// <remarks>Caller must encode script data before calling</remarks>
		private int UpdateWindowGroupScript(string connectionString, string userName, string sScript, string sMoniker)
		{
			int nReturnVal = -1;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
					RemotingLog.WriteFile("UpdateWindowGroupScript (" + userName + ")");
				string dbScript = GetWindowGroupScript(connectionString, userName, sMoniker);

				if(dbScript.Trim() != sScript.Trim())
				{
					SqlParameter _scriptParam = new SqlParameter("@Script", SqlDbType.Text);
					_scriptParam.Value = sScript;
					SqlParameter _monikerParam = new SqlParameter("@Moniker", SqlDbType.VarChar, 150);
					_monikerParam.Value = sMoniker;

					nReturnVal = ZALDETIAShared.Data.SqlHelper.ExecuteNonQuery(DecryptionConnectionString(connectionString), CommandType.StoredProcedure, "UpdateWindowGroupScript", _scriptParam, _monikerParam);
				}
				else
				{
					//Script is the same - No changes have been made
					nReturnVal = 1;
					if (m_CurrentLog == LogType.Verbose)
						RemotingLog.WriteFile("UpdateWindowGroupScript (" + userName + "). No changes made - DB has not been updated.");
				}
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | UpdateWindowGroupScript failed (" + userName + ")");
			}
				
			return nReturnVal;
		}

		/// <summary>
		/// Again, this method simply updates the project column value of the WindowGroup table, but
		/// take a compressed input
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="input">The project information in a compressed byte array</param>
		/// <param name="originalsize">The original size of the input array</param>
		/// <param name="sMoniker">The moniker of the window group object to update</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		public int UpdateWindowGroupProjectZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWindowGroupProject(connectionString, userName, ret, sMoniker);
		}	

		/// <summary>
		/// Again, this method simply updates the script column value of the WindowGroup table, but
		/// take a compressed input
		/// </summary>
		/// <param name="connectionString">The connection string</param>
		/// <param name="userName">The username for the person invoking the method</param>
		/// <param name="input">The script information in a compressed byte array</param>
		/// <param name="originalsize">The original size of the input array</param>
		/// <param name="sMoniker">The moniker of the window group object to update</param>
		/// <returns>1 indicating the call was a success, -1 indicating the call was a failure</returns>
		public int UpdateWindowGroupScriptZip(string connectionString, string userName, byte[] input, int originalsize, string sMoniker)
		{
			string ret = m_pZipManager.DecompressString(input, originalsize);
			return UpdateWindowGroupScript(connectionString, userName, ret, sMoniker);
		}	
		#endregion

		#region WSIDsToWIDs Table methods
		/// <summary>
		/// Maps window set ids to window ids. A failure returns null.
		/// </summary>
		private DataSet GetWSIDsToWIDs(string ConnString, string UserName)
		{
			String strSQL = "Select WSID, WID from WindowsToWindowSets";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
				{
					RemotingLog.WriteFile("Get WSIDsToWIDs (" + UserName + ")");
				}
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(ConnString), CommandType.Text, strSQL);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetWSIDsToWIDs failed(" + UserName + ")");
			}

			return ds;
		}

		public DataSetObj GetWSIDsToWIDsZip(string ConnString, string UserName)
		{
			DataSet ds = GetWSIDsToWIDs(ConnString, UserName);
			return m_pZipManager.CompressDataSet(ds);
		}
		#endregion

		#region ProductGroups Table Methods
		/// <summary>
		/// Gets the full ProductGroups Table
		/// </summary>
		/// <param name="ConnString">Connection String to Database</param>
		/// <param name="UserName">Username Accessing Database</param>
		/// <returns>DataSet containing the ProductGroups Table</returns>
		private DataSet GetProductGroups(string ConnString, string UserName)
		{
			String strSQL = "Select * from ProductGroups";
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
				{
					RemotingLog.WriteFile("GetProductGroups (" + UserName + ")");
				}
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(ConnString), CommandType.Text, strSQL);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetProductGroups failed(" + UserName + ")");
			}
			return ds;
		}

		/// <summary>
		/// Zips the Results of GetProductGroups
		/// </summary>
		/// <param name="ConnString">Connection String to Database</param>
		/// <param name="UserName">Username Accessing Database</param>
		/// <returns>DataSetObj Compressed - The ProductGroups Datatable</returns>
		public DataSetObj GetProductGroupsZip(string ConnString, string UserName)
		{
			DataSet ds = GetProductGroups(ConnString, UserName);
			return m_pZipManager.CompressDataSet(ds);
		}

		/// <summary>
		/// Gets the ClientID's from a Given ProductGroupID from the ProductGroupToClients Table
		/// </summary>
		/// <param name="ConnString">Connection String to Database</param>
		/// <param name="UserName">Username Accessing Database</param>
		/// <param name="ProductGroupID">ID of Product Group to Lookup Clients For</param>
		/// <returns>a DataSet contianing a List of ClientID's for a Given ProductGroupID</returns>
		private DataSet GetClientsForProductGroup(string ConnString, string UserName, int ProductGroupID)
		{
			// ProductGroupID is an int, so only digits are appended.
			String strSQL = "Select ClientID from ProductGroupsToClients where ProductGroupID = " + ProductGroupID.ToString();
			DataSet ds = null;

			try
			{
				if (m_CurrentLog == LogType.Verbose)
				{
					RemotingLog.WriteFile("GetClientsForProductGroup (" + UserName + ")");
				}
				ds = ZALDETIAShared.Data.SqlHelper.ExecuteDataset(DecryptionConnectionString(ConnString), CommandType.Text, strSQL);
			}
			catch(Exception ex)
			{
				RemotingLog.WriteFile(ex.Message + " | GetClientsForProductGroup failed(" + UserName + ")");
			}

			return ds;
		}

		/// <summary>
		/// Zips a Call to GetClientsForProductGroup
		/// </summary>
		/// <param name="ConnString">Connection String to Database</param>
		/// <param name="UserName">Username Accessing Database</param>
		/// <param name="ProductGroupID">ID of Product Group to Lookup Clients For</param>
		/// <returns>DataSetObj containing a List of ClientID's for a Given ProductGroupID</returns>
		public DataSetObj GetClientsForProductGroupZip(string ConnString, string UserName, int ProductGroupID)
		{
			DataSet ds = GetClientsForProductGroup(ConnString, UserName, ProductGroupID);
			return m_pZipManager.CompressDataSet(ds);
		}
		#endregion
	}
}
