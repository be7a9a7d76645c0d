using System;
using System.Net;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Data
{
	/// <summary>
	/// This class provides methods for locking a row and releasing the lock
	/// </summary>
	public class IxraRa
	{
		///<summary>
		/// Constructor. No args.
		///	</summary>
		/// <returns>IxraRa</returns>
		public IxraRa()
		{
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="lockExpiration">Time interval in hours.
		/// Lock Expiration interval supports fractional values such as 0.5 etc
		/// If defaulted, no rows are purged</param>
		/// <returns>A LockInfo object containing lock information</returns>
		public static LockInfo RequestLock(string lockConn, string userID, string moduleName,
											MasterTables tableName, string rowID, double lockExpiration, bool UseFENMEROSchema)
		{
			// UseFENMEROSchema picks the key type: rowID must parse as an int for the FENMERO schema and
			// as a Guid otherwise. userID must always be a Guid string. Bad input throws
			// FormatException before any database call.
			if (UseFENMEROSchema)
				return RequestLock(lockConn, new Guid(userID), moduleName, tableName ,Convert.ToInt32(rowID), lockExpiration);
			else
				return RequestLock(lockConn, new Guid(userID), moduleName, tableName, new Guid(rowID), lockExpiration);
		}

		/// <summary>
		/// FENMERO V2 version of RequestLock
		/// </summary>
		private static LockInfo RequestLock(string lockConn, Guid userID, string moduleName,
							   MasterTables tableName, int rowID, double lockExpiration)
		{
			// Get the IP address along with the host name
			string serverName = Dns.GetHostName();
			string serverIPAddress = null;

			IPHostEntry ipHost = Dns.GetHostByName(serverName);

			// If the host resolves to no addresses, @HostIP is sent with a null value.
			if(ipHost.AddressList.Length > 0)
				serverIPAddress = ipHost.AddressList[0].ToString();

			// Create a command object
			SqlCommand cmd = new SqlCommand("RequestLock");
			// The procedure's parameter names below must match exactly, because stored procedure
			// parameters are bound by name.
			cmd.CommandType = CommandType.StoredProcedure;

			SqlParameter cmdParameter;
			SqlConnection sqlConnObj = null;

			// Get the command object ready with parameters
			cmdParameter = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
			cmdParameter.Value = userID;
			cmd.Parameters.Add(cmdParameter);

			// HostName and HostIP are stored with the lock. They are what a later requester sees
			// as the holder's machine.
			cmdParameter = new SqlParameter("@HostName", SqlDbType.VarChar, 100);
			cmdParameter.Value = serverName;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@HostIP", SqlDbType.VarChar, 15);
			cmdParameter.Value = serverIPAddress;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
			cmdParameter.Value = moduleName;
			cmd.Parameters.Add(cmdParameter);

			// TableName is of data type string length 50 and does not allow nulls
			cmdParameter = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
			// The enum member name is sent as the table name. A value that is not a defined
			// MasterTables member gives null here.
			cmdParameter.Value = Enum.GetName(typeof(MasterTables), tableName);
			cmd.Parameters.Add(cmdParameter);

            //All the 4 fields are needed
            switch (tableName)
			{
				// Exactly one of the three ID parameters carries rowID, and the other two get -1.
				// A table value not listed here adds none of them.
				case MasterTables.AssemblySequence:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);
					break;
				case MasterTables.PurchasedPart:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);
					break;
				case MasterTables.PurchaseOrder:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);
					break;
			}

			// @LockExpiration is sent only when it is positive. For zero or negative values the
			// procedure uses its own default, and the doc comment says nothing is purged then.
			// Fractions such as 0.5 are passed through as hours.
			if (lockExpiration>0)
			{
				cmdParameter = new SqlParameter("@LockExpiration", SqlDbType.Float);
				cmdParameter.Value = lockExpiration;
				cmd.Parameters.Add(cmdParameter);
			}

			SqlDataReader reader = null;
			// "0" is the failure marker for this schema. It survives only when no result row
			// carries a lock ID (no rows or a null first column), and
			// callers test for exactly "0".
			string lockID = "0";
			LockInfo info = new LockInfo();
			try
			{
				// Create and open a SqlConnection object
				// NOTE : Never trust the value you pass in - Scheduler uses the date returned as _LockTime.
				//        if you simply return "1/1/1888 99:99:99 PM", Server Explorer will show different values
				//        than what is in the Table.
				sqlConnObj = new SqlConnection(lockConn);
				sqlConnObj.Open();
				cmd.Connection = sqlConnObj;
				reader = cmd.ExecuteReader();

				while(reader.Read())
				{
					// A non-null first column means the procedure granted a new lock and returned
					// its ID. A null first column means the row is already locked, and that result
					// row describes the existing lock instead.
					if (reader[0] != DBNull.Value)
					{
						lockID = Convert.ToString(reader[0]);
						// No existing lock - we got the lock on this row
						info.ExistingLockID = "0";
					}
					else
					{
						// These overwrite the local host name and IP with the current holder's, so
						// the returned LockInfo describes the holder. The autoUnlock check in the
						// config overloads compares this HostName with Dns.GetHostName().
						serverIPAddress = Convert.ToString(reader["HostIP"]);
						serverName = Convert.ToString(reader["HostName"]);
						info.ExistingLockID = Convert.ToString(reader["ExistingLockID"]);
					}

					// LockTime and UserID are read on both branches. On success they describe the
					// new lock; otherwise they describe the holder's lock, and the dialogs show
					// them.
					info.LockTime = (DateTime)reader["LockTime"];
					info.UserID = Convert.ToString(reader["UserID"]);
				}
			}
			finally
			{
				if(reader != null)
					reader.Close();
				if(sqlConnObj != null)
				{
					sqlConnObj.Close();
					sqlConnObj.Dispose();
				}
			}

			info.HostIP = serverIPAddress;
			info.HostName = serverName;
			info.LockID = lockID;
			return info;
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <returns>A LockInfo object containing lock information</returns>
		private static LockInfo RequestLock(string lockConn, Guid userID, string moduleName,
							   MasterTables tableName, Guid rowID, double lockExpiration)
		{
			// Get the IP address along with the host name
			string serverName = Dns.GetHostName();
			string serverIPAddress = null;

			IPHostEntry ipHost = Dns.GetHostByName(serverName);

			if(ipHost.AddressList.Length > 0)
				serverIPAddress = ipHost.AddressList[0].ToString();

			// Create a command object
			SqlCommand cmd = new SqlCommand(SP_REQUEST_LOCK);
			cmd.CommandType = CommandType.StoredProcedure;

			SqlParameter cmdParameter;
			SqlConnection sqlConnObj = null;

			// Get the command object ready with parameters
			cmdParameter = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
			cmdParameter.Value = userID;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@HostName", SqlDbType.VarChar, 100);
			cmdParameter.Value = serverName;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@HostIP", SqlDbType.VarChar, 15);
			cmdParameter.Value = serverIPAddress;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
			cmdParameter.Value = moduleName;
			cmd.Parameters.Add(cmdParameter);

			// TableName is of data type string length 50 and does not allow nulls
			cmdParameter = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
			cmdParameter.Value = Enum.GetName(typeof(MasterTables), tableName);
			cmd.Parameters.Add(cmdParameter);

			// RowID is of data type uniqueidentifier and does not allow nulls
			cmdParameter = new SqlParameter("@RowID", SqlDbType.UniqueIdentifier);
			// The Guid-key schema identifies the row with a single @RowID, not the three per-table
			// IDs.
			cmdParameter.Value = rowID;
			cmd.Parameters.Add(cmdParameter);

			if (lockExpiration>0)
			{
				cmdParameter = new SqlParameter("@LockExpiration", SqlDbType.Float);
				cmdParameter.Value = lockExpiration;
				cmd.Parameters.Add(cmdParameter);
			}

			SqlDataReader reader = null;
			// The Guid.Empty string is the failure marker for this schema. Callers compare LockID
			// against Guid.Empty.ToString(), so the two text forms must stay identical.
			string lockID = Guid.Empty.ToString();
			LockInfo info = new LockInfo();
			try
			{
				// Create and open a SqlConnection object
				// NOTE : Never trust the value you pass in - Scheduler uses the date returned as _LockTime.
				//        if you simply return "1/1/1888 99:99:99 PM", Server Explorer will show different values
				//        than what is in the Table.
				sqlConnObj = new SqlConnection(lockConn);
				sqlConnObj.Open();
				cmd.Connection = sqlConnObj;
				// CloseConnection closes the connection when the reader closes. Dispose in the
				// finally still covers the paths where the reader was never opened.
				reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);

				while(reader.Read())
				{
					if (reader[0] != DBNull.Value)
					{
						lockID = Convert.ToString(reader[0]);
						// No existing lock - we got the lock on this row
						info.ExistingLockID = Guid.Empty.ToString();
					}
					else
					{
						serverIPAddress = Convert.ToString(reader["HostIP"]);
						serverName = Convert.ToString(reader["HostName"]);
						info.ExistingLockID = Convert.ToString(reader["ExistingLockID"]);
					}

					info.LockTime = (DateTime)reader["LockTime"];
					info.UserID = Convert.ToString(reader["UserID"]);
				}
			}
			finally
			{
				if(reader != null)
					reader.Close();
				if(sqlConnObj != null)
					sqlConnObj.Dispose();
			}

			info.HostIP = serverIPAddress;
			info.HostName = serverName;
			info.LockID = lockID;
			return info;
		}
	
		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <returns>A LockInfo object containing lock information</returns>
		public static LockInfo RequestLock(string lockConn, string userID, string moduleName,
											MasterTables tableName, string rowID, bool UseFENMEROSchema)
		{
			if (UseFENMEROSchema)
				return RequestLock(lockConn, new Guid(userID), moduleName, tableName ,Convert.ToInt32(rowID), 0);
			else
				//3.5 - Just to reduce subsequent changes the Guids are changed only for v2 right now
				return RequestLock(lockConn, new Guid(userID), moduleName, tableName, new Guid(rowID), 0);
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="allowUnlock">Determines whether the user will be asked with a dialog box to unlock a locked row</param>
		/// <returns>A LockInfo object containing lock information</returns>
		public static LockInfo RequestLock(SchedulerConfiguration config, string userID, string moduleName, 
											MasterTables tableName, string rowID, bool allowUnlock, bool autoUnlock, bool HideDialog)
		{
			if (config.UseFENMEROSchema)
				return RequestLock(config, new Guid(userID), moduleName, tableName ,Convert.ToInt32(rowID), allowUnlock, autoUnlock, HideDialog);
			else
				//3.5 - Just to reduce subsequent changes the Guids are changed only for v2 right now
				return RequestLock(config, new Guid(userID), moduleName, tableName, new Guid(rowID), allowUnlock, autoUnlock, HideDialog);
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="allowUnlock">Determines whether the user will be asked with a dialog box to unlock a locked row</param>
		/// <returns>A LockInfo object containing lock information</returns>
		public static LockInfo RequestLock(SchedulerConfiguration config, string userID, string moduleName, 
											MasterTables tableName, string rowID, bool allowUnlock)
		{
			if (config.UseFENMEROSchema)
				return RequestLock(config, new Guid(userID), moduleName, tableName ,Convert.ToInt32(rowID), allowUnlock, false, false);
			else
				//3.5 - Just to reduce subsequent changes the Guids are changed only for v2 right now
				return RequestLock(config, new Guid(userID), moduleName, tableName, new Guid(rowID), allowUnlock, false, false);
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="allowUnlock">Determines whether the user will be asked with a dialog box to unlock a locked row</param>
		/// <returns>A LockInfo object containing lock information</returns>
		public static LockInfo RequestLock(SchedulerConfiguration config, 
											string userID, 
											string moduleName, 
											MasterTables tableName, 
											string rowID, 
											bool allowUnlock, 
											bool autoUnlock)
		{
			if (config.UseFENMEROSchema)
				return RequestLock(config, new Guid(userID), moduleName, tableName ,Convert.ToInt32(rowID), allowUnlock, autoUnlock,false);
			else
				//3.5 - Just to reduce subsequent changes the Guids are changed only for v2 right now
				return RequestLock(config, new Guid(userID), moduleName, tableName, new Guid(rowID), allowUnlock, autoUnlock,false);
		}		
		/// <summary>
		/// FENMERO 3.2 version of RequestLock
		/// </summary>
		private static LockInfo RequestLock(SchedulerConfiguration config, 
											Guid userID, 
											string moduleName, 
											MasterTables tableName, 
											int rowID, 
											bool allowUnlock,
											bool autoUnlock,
											bool HideDialog)
		{
			LockInfo info;
            double lockExpiration = config.RowLockExpiration;
			
			// Attempt the lock first
			info = RequestLock(config.FENMEROConnectionString, userID, moduleName, tableName, rowID, lockExpiration);
			// The retry and dialog paths run only when the first request returned no new lock ID.
			if (info.LockID == "0")
			{
				// Lock Request failed. Check to see if the client app towards which this call is being made on
				// is the same as the client app from where the call is being initiated and the lock held by the
				// same client, which is inexpired, is then approved for unlocking.. This is special case
				if ((autoUnlock) && (Dns.GetHostName() == info.HostName))
				{
					//Call is made to its own client app
					//Hence there is no ambiguity. Release the old lock first and then attempt to request for the lock again
					IxraRa.ReleaseLock(config.FENMEROConnectionString, info.ExistingLockID, config.UseFENMEROSchema);
					// The old lock must be released before requesting again, or the new request
					// would find the row still locked. The result of this second request replaces
					// info, even if it fails again.
					info = IxraRa.RequestLock(config.FENMEROConnectionString, userID, moduleName, tableName, rowID, lockExpiration);
				}
				else
				{
					// Give user a chance to Unlock
					string lockUserName = "";
					// Unlock is offered only when the holder's lock ID is known and is not "0";
					// otherwise only the information message is shown.
					if ((allowUnlock) && (info.ExistingLockID != "0"))
					{
						// With HideDialog set, nothing is shown and the failed LockInfo is
						// returned unchanged.
						if (!HideDialog)
						{
							lockUserName = IxraRa.GetUserName(info.UserID, config);
							if (ZALDETIABox.Show(
								string.Format("{0} locked this record at {1}.\n", lockUserName, info.LockTime.ToString()) + "Do you want to unlock this record?",
								"Confirm", MessageBoxButtons.YesNo) == DialogResult.Yes)
							{
								// The release goes through the schema-dispatching public overload,
								// so ExistingLockID must parse as an int when UseFENMEROSchema is set
								// and as a Guid otherwise.
								IxraRa.ReleaseLock(config.FENMEROConnectionString, info.ExistingLockID, config.UseFENMEROSchema);
								info = IxraRa.RequestLock(config.FENMEROConnectionString, userID, moduleName, tableName, rowID, lockExpiration);
							}
						}
					}
					else
					{
						if (!HideDialog)
						{
							lockUserName = IxraRa.GetUserName(info.UserID, config);
							ZALDETIABox.Show(
								string.Format("{0} locked this record at {1}", lockUserName, info.LockTime.ToString()),
								"Information");
						}
					}
				}
			}

			return info;
		}

		/// <summary>
		/// FENMERO 3.5 v2 and higher version of RequestLock
		/// </summary>
		private static LockInfo RequestLock(SchedulerConfiguration config, 
											Guid userID, 
											string moduleName, 
											MasterTables tableName, 
											Guid rowID, 
											bool allowUnlock,
											bool autoUnlock,
											bool HideDialog)
		{
			LockInfo info;
			double lockExpiration = config.RowLockExpiration;
			
			// Attempt the lock first
			info = RequestLock(config.SchedulerConnectionString, userID, moduleName, tableName, rowID, lockExpiration);

			// Same flow as the int-key version, but against SchedulerConnectionString with the
			// Guid.Empty marker.
			if(info.LockID == Guid.Empty.ToString())
			{
				// Lock Request failed. Check to see if the client app towards which this call is being made on
				// is the same as the client app from where the call is being initiated and the lock held by the
				// same client, which is inexpired, is then approved for unlocking.. This is special case
				if ((autoUnlock) && (Dns.GetHostName() == info.HostName))
				{
					//Call is made to its own client app
					//Hence there is no ambiguity. Release the old lock first and then attempt to request for the lock again
					IxraRa.ReleaseLock(config.SchedulerConnectionString, info.ExistingLockID, config.UseFENMEROSchema);
					info = IxraRa.RequestLock(config.SchedulerConnectionString, userID, moduleName, 
								tableName, rowID, lockExpiration);
				}
				else
				{
					// Give user a chance to Unlock
					string lockUserName = "";
					if ((allowUnlock) && (info.ExistingLockID != Guid.Empty.ToString()))
					{
						if (!HideDialog)
						{
							lockUserName = IxraRa.GetUserName(info.UserID, config);
							if (ZALDETIABox.Show(
								string.Format("{0} locked this record at {1}.\n", lockUserName, info.LockTime.ToString()) +
								"Do you want to unlock this record?",
								"Confirm", MessageBoxButtons.YesNo) == DialogResult.Yes) 
							{
								// The release comes before the new request so the request does not
								// meet the old lock.
								IxraRa.ReleaseLock(config.SchedulerConnectionString, info.ExistingLockID, config.UseFENMEROSchema);
								info = IxraRa.RequestLock(config.SchedulerConnectionString, userID, moduleName, tableName, rowID, lockExpiration);
							}						
						}
					}
					else
					{
						if (!HideDialog)
						{
							lockUserName = IxraRa.GetUserName(info.UserID, config);
							ZALDETIABox.Show(
								string.Format("{0} locked this record at {1}", lockUserName, info.LockTime.ToString()),
								"Information");
						}
					}
				}
			}		
	
			return info;
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// If you are unable to lock and it is centrally managed, GoCenter will be launched and the user
		/// will be given a chance to unlock the row - only if allowUnlock is true
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="allowUnlock">Determines whether the user will be asked with a dialog box to unlock a locked row</param>
		/// <param name="lockExpiration">Time interval in hours.
		/// Lock Expiration interval supports fractional values such as 0.5 etc
		/// If defaulted, no rows are purged</param>
		public static LockInfo RequestLock(string SchedulerConnection, string brabeRenConn, 
											string userID, string moduleName, 
											MasterTables tableName, string rowID, 
											bool allowUnlock, double lockExpiration, bool UseFENMEROSchema)
		{
			if (UseFENMEROSchema)
				return RequestLock(SchedulerConnection, new Guid(userID), moduleName, tableName ,Convert.ToInt32(rowID), allowUnlock, lockExpiration);
			else
				return RequestLock(SchedulerConnection, brabeRenConn, new Guid(userID), moduleName, tableName, new Guid(rowID), allowUnlock, lockExpiration);
		}

		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// If you are unable to lock and it is centrally managed, GoCenter will be launched and the user
		/// will be given a chance to unlock the row - only if allowUnlock is true
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="allowUnlock">Determines whether the user will be asked with a dialog box to unlock a locked row</param>
		/// <param name="lockExpiration">Time interval in hours.
		/// Lock Expiration interval supports fractional values such as 0.5 etc
		/// If defaulted, no rows are purged</param>
		private static LockInfo RequestLock(string FENMEROConnection, Guid userID, string moduleName,
								MasterTables tableName, int rowID, bool allowUnlock, double lockExpiration)
		{
			LockInfo info = RequestLock(FENMEROConnection, userID, moduleName, tableName, rowID, lockExpiration);

			// This overload has no autoUnlock or HideDialog option. On failure it always shows a
			// dialog.
			if (info.LockID == "0")
			{
				// Give user a chance to Unlock
				string lockUserName = IxraRa.GetUserName(info.UserID, FENMEROConnection, true);

				if (allowUnlock && (info.ExistingLockID != "0"))
				{
					if (ZALDETIABox.Show(
						string.Format("{0} locked this record at {1}.\n",lockUserName, info.LockTime.ToString()) + "Do you want to unlock this record?",
						"Confirm", MessageBoxButtons.YesNo) == DialogResult.Yes)
					{
						// The FENMERO flag is hard-coded true, so ExistingLockID must be an int
						// string.
						IxraRa.ReleaseLock(FENMEROConnection, info.ExistingLockID, true);
						// The retry goes through the public overload without an expiration, so no
						// @LockExpiration is sent on this second attempt even if the first one had
						// one.
						info = IxraRa.RequestLock(FENMEROConnection, userID.ToString(), moduleName, tableName, rowID.ToString(), true);
					}

				}
				else
					ZALDETIABox.Show(
						string.Format("{0} locked this record at {1}", lockUserName, info.LockTime.ToString()),
						"Information");
			}

			return info;
		}


			
		/// <summary>
		/// Attempts to lock a row. Only one user is allowed to lock a row.
		/// If you are unable to lock and it is centrally managed, GoCenter will be launched and the user
		/// will be given a chance to unlock the row - only if allowUnlock is true
		/// </summary>
		/// <param name="userID">User ID who is locking the Table</param>
		/// <param name="moduleName">Module from which the lock is being requested</param>
		/// <param name="tableName">The enum "MasterTables" which is the name of the table to be locked</param>
		/// <param name="rowID">Primary key of the row to the locked</param>
		/// <param name="allowUnlock">Determines whether the user will be asked with a dialog box to unlock a locked row</param>
		/// <param name="lockExpiration">Time interval in hours.
		/// Lock Expiration interval supports fractional values such as 0.5 etc
		/// If defaulted, no rows are purged</param>
		private static LockInfo RequestLock(string schedulerConn, string brabeRenConn,
								Guid userID, string moduleName,
								MasterTables tableName, Guid rowID, bool allowUnlock, double lockExpiration)
		{
			LockInfo info = RequestLock(schedulerConn, userID, moduleName, tableName, rowID, lockExpiration);

			// On failure the holder's name comes from brabeRenConn, while the lock itself lives
			// in schedulerConn.
			if (info.LockID == Guid.Empty.ToString())
			{
				// Give user a chance to Unlock
				string lockUserName = IxraRa.GetUserName(info.UserID, brabeRenConn, false);
			
				if (allowUnlock && (info.ExistingLockID != Guid.Empty.ToString()))
				{
					if (ZALDETIABox.Show(
						string.Format("{0} locked this record at {1}.\n",lockUserName, info.LockTime.ToString()) + "Do you want to unlock this record?",
						"Confirm", MessageBoxButtons.YesNo) == DialogResult.Yes)
					{
						// The schema flag is hard-coded false, so ExistingLockID must parse as a
						// Guid.
						IxraRa.ReleaseLock(schedulerConn, info.ExistingLockID, false);
						// As in the int-key path, the retry is made without an expiration value.
						info = IxraRa.RequestLock(schedulerConn, userID.ToString(), moduleName, tableName, rowID.ToString(), false);
					}
						
				}
				else
					ZALDETIABox.Show(
						string.Format("{0} locked this record at {1}", lockUserName, info.LockTime.ToString()),
						"Information");
			}

			return info;
		}

		/// <summary>
		/// Releases the lock on a table
		/// </summary>
		/// <param name="lockID">The ID of the lock. Returned from a RequestLock call</param>
		public static void ReleaseLock(string lockConn, string lockID, bool UseFENMEROSchema)
		{
			// lockID must be the text form returned by RequestLock for the same schema. An int
			// string is expected for FENMERO and a Guid string otherwise, and a mismatch throws
			// FormatException here.
			if (UseFENMEROSchema)
				ReleaseLockV2(lockConn, Convert.ToInt32(lockID));
			else
				ReleaseLock(lockConn, new Guid(lockID));
		}

		/// <summary>
		/// FENMERO v2 version of ReleaseLock
		/// </summary>
		private static void ReleaseLockV2(string lockConn, int lockID)
		{
			// The FENMERO schema uses the unprefixed procedure name, while the other schema uses
			// SP_RELEASE_LOCK.
			SqlCommand cmd = new SqlCommand("ReleaseLock");
			cmd.CommandType = CommandType.StoredProcedure;

			SqlParameter cmdParameter;
			SqlConnection sqlConnObj = null;

			cmdParameter = new SqlParameter("@LockID", SqlDbType.Int);
			cmdParameter.Value = lockID;
			cmd.Parameters.Add(cmdParameter);

			try
			{
				sqlConnObj = new SqlConnection(lockConn);
				sqlConnObj.Open();
				cmd.Connection = sqlConnObj;
				cmd.ExecuteNonQuery();
			}
			catch {}
			finally
			{
				if(cmd != null)
					cmd.Dispose();
				if(sqlConnObj != null)
				{
					sqlConnObj.Close();
					sqlConnObj.Dispose();
				}
			}
		}

		/// <summary>
		/// Releases the lock on a table
		/// </summary>
		/// <param name="lockID">The ID of the lock. Returned from a RequestLock call</param>
		private static void ReleaseLock(string lockConn, Guid lockID)
		{
			SqlCommand cmd = new SqlCommand(SP_RELEASE_LOCK);
			cmd.CommandType = CommandType.StoredProcedure;

			SqlParameter cmdParameter;
			SqlConnection sqlConnObj = null;

			// Assuming the Stored Proc does not allow nulls for LockID
			cmdParameter = new SqlParameter("@LockID", SqlDbType.UniqueIdentifier);
			cmdParameter.Value = lockID;
			cmd.Parameters.Add(cmdParameter);

			try
			{
				sqlConnObj = new SqlConnection(lockConn);
				sqlConnObj.Open();
				cmd.Connection = sqlConnObj;
				cmd.ExecuteNonQuery();
			}
			catch {}
			finally
			{
				if(cmd != null)
					cmd.Dispose();
				if(sqlConnObj != null)
				{
					sqlConnObj.Close();
					sqlConnObj.Dispose();
				}
			}
		}

		/// <summary>
		/// Returns the ID of the lock on a specified row
		/// </summary>
		/// <param name="config">SchedulerConfiguration object that holds the configuration settings for
		/// the connection string, etc.</param>
		/// <param name="moduleName">The name of the module that holds the lock</param>
		/// <param name="tableName">The table that holds the lock</param>
		/// <param name="rowID">The ID of the locked row.</param>
		/// <returns>The string lockID that describes the lock on the specified row.</returns>
		public static string GetExistingLockID(SchedulerConfiguration config, string moduleName, MasterTables tableName,
	string rowID)
		{
			// Unlike RequestLock and ReleaseLock, the lookups below have no catch, so connection
			// and query errors reach the caller.
			if (config.UseFENMEROSchema)
				return GetExistingLockID(config, moduleName, tableName, Convert.ToInt32(rowID));
			else
				return GetExistingLockID(config, moduleName, tableName, new Guid(rowID));
		}

		/// <summary>
		/// Returns the ID of the lock on a specified row for version 2 databases with int surrogate keys
		/// </summary>
		/// <param name="config">SchedulerConfiguration object that holds the configuration settings for
		/// the connection string, etc.</param>
		/// <param name="moduleName">The name of the module that holds the lock</param>
		/// <param name="tableName">The table that holds the lock</param>
		/// <param name="rowID">The ID of the locked row.</param>
		/// <returns>The string lockID that describes the lock on the specified row.</returns>
		private static string GetExistingLockID(SchedulerConfiguration config, string moduleName, 
			MasterTables tableName, int rowID)
		{
			SqlConnection connObj = null;
			SqlDataReader reader = null;
			string lockID = string.Empty;
			SqlParameter cmdParameter;

			//Get From Stored Proc
			SqlCommand cmd = new SqlCommand("GetExistingLockID");
			cmd.CommandType = CommandType.StoredProcedure;
			// Here the timeout comes from configuration; the connection-string overloads use fixed
			// values in seconds instead.
			cmd.CommandTimeout = config.CommandTimeOut;

			cmdParameter = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
			cmdParameter.Value = moduleName;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
			cmdParameter.Value = Enum.GetName(typeof(MasterTables), tableName);
			cmd.Parameters.Add(cmdParameter);

			// This uses the same one-real-ID, others -1 layout as RequestLock, so both procedures
			// see matching keys.
			switch (tableName)
			{
				case MasterTables.AssemblySequence:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);
					break;
				case MasterTables.PurchasedPart:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);
					break;
				case MasterTables.PurchaseOrder:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);
					break;
			}

			try
			{
				// The FENMERO lookup always uses FENMEROConnectionString, and the Guid lookup uses
				// SchedulerConnectionString.
				connObj = new SqlConnection(config.FENMEROConnectionString);
				connObj.Open();
				cmd.Connection = connObj;
				reader = cmd.ExecuteReader();

				// If several rows come back, the last non-null LockID wins. The result is
				// string.Empty when no lock exists or every value is null.
				while(reader.Read())
				{
					if(reader[0] != DBNull.Value)
					{
						lockID = Convert.ToString(reader[0]);
					}
				}
			}
			finally
			{
				if(reader!= null)
					reader.Close();
				if(connObj != null)
				{
					connObj.Close();
					connObj.Dispose();
				}
			}
			return lockID;
		}

		private static string GetExistingLockID(SchedulerConfiguration config, string moduleName, 
									MasterTables tableName, Guid rowID)
		{
			SqlConnection connObj = null;
			SqlDataReader reader = null;
			string lockID = string.Empty; 
			SqlParameter strParam;

			//Get From Database
			SqlCommand cmd = new SqlCommand("SELECT LockID FROM IxraRaTable WHERE ModuleName = @ModuleName " +
												"AND TableName= @TableName AND RowID = @RowID");
			cmd.CommandType  = CommandType.Text;
			cmd.CommandTimeout  = config.CommandTimeOut;

			strParam = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
			strParam.Value = moduleName;
			cmd.Parameters.Add(strParam);

			strParam = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
			strParam.Value = Enum.GetName(typeof(MasterTables), tableName);
			cmd.Parameters.Add(strParam);

			strParam = new SqlParameter("@RowID", SqlDbType.UniqueIdentifier);
			strParam.Value = rowID;
			cmd.Parameters.Add(strParam);
			
			try
			{
				// CloseConnection releases the connection with the reader; Dispose covers the case
				// where ExecuteReader was never reached.
				connObj = new SqlConnection(config.SchedulerConnectionString);
				connObj.Open();
				cmd.Connection = connObj;
				reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);

				while(reader.Read())
				{
					if(reader[0] != DBNull.Value)
					{
						lockID = Convert.ToString(reader[0]);
					}
				}
			}
			finally
			{
				if(reader!= null)
					reader.Close();
				if(connObj != null)
					connObj.Dispose();
			}
			return lockID;
		}

		/// <summary>
		/// This mirrors the config overload but takes the connection string directly. In that case
		/// fixed timeouts apply: 900 seconds for FENMERO and 50 for the Guid schema.
		/// </summary>
		public static string GetExistingLockID(string schedulerConn, string moduleName, MasterTables tableName,
									string rowID, bool UseFENMEROSchema)
		{
			if (UseFENMEROSchema)
				return GetExistingLockID(schedulerConn, moduleName, tableName, Convert.ToInt32(rowID));
			else
				return GetExistingLockID(schedulerConn, moduleName, tableName, new Guid(rowID));
		}


		/// <summary>
		/// Returns the ID of the lock on a specified row for version 2 databases with int surrogate keys
		/// </summary>
		/// <param name="FENMEROConnection">The connection string of the database that holds the locks.</param>
		/// <param name="moduleName">The name of the module that holds the lock</param>
		/// <param name="tableName">The table that holds the lock</param>
		/// <param name="rowID">The ID of the locked row.</param>
		/// <returns>The string lockID that describes the lock on the specified row.</returns>
		private static string GetExistingLockID(string FENMEROConnection, string moduleName, 
			MasterTables tableName, int rowID)
		{
			SqlConnection connObj = null;
			SqlDataReader reader = null;
			string lockID = string.Empty;
			SqlParameter cmdParameter;

			//Get From Stored Proc
			SqlCommand cmd = new SqlCommand("GetExistingLockID");
			cmd.CommandType = CommandType.StoredProcedure;
			// A fixed 900-second timeout applies because no configuration object is available
			// here.
			cmd.CommandTimeout = 900;

			cmdParameter = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
			cmdParameter.Value = moduleName;
			cmd.Parameters.Add(cmdParameter);

			cmdParameter = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
			cmdParameter.Value = Enum.GetName(typeof(MasterTables), tableName);
			cmd.Parameters.Add(cmdParameter);

			switch (tableName)
			{
				case MasterTables.AssemblySequence:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);
					break;
				case MasterTables.PurchasedPart:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);
					break;
				case MasterTables.PurchaseOrder:
					cmdParameter = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
					cmdParameter.Value = rowID;
					cmd.Parameters.Add(cmdParameter);

					cmdParameter = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
					cmdParameter.Value = -1;
					cmd.Parameters.Add(cmdParameter);
					break;
			}

			try
			{
				connObj = new SqlConnection(FENMEROConnection);
				connObj.Open();
				cmd.Connection = connObj;
				reader = cmd.ExecuteReader();

				while(reader.Read())
				{
					if(reader[0] != DBNull.Value)
					{
						lockID = Convert.ToString(reader[0]);
					}
				}
			}
			finally
			{
				if(reader!= null)
					reader.Close();
				if(connObj != null)
				{
					connObj.Close();
					connObj.Dispose();
				}
			}
			return lockID;
		}

		private static string GetExistingLockID(string schedulerConn, string moduleName, 
			MasterTables tableName, Guid rowID)
		{
			SqlConnection connObj = null;
			SqlDataReader reader = null;
			string lockID = string.Empty; 
			SqlParameter strParam;

			//Get From Database
			SqlCommand cmd = new SqlCommand("SELECT LockID FROM IxraRaTable WHERE ModuleName = @ModuleName " +
				"AND TableName= @TableName AND RowID = @RowID");
			cmd.CommandType  = CommandType.Text;
			// A fixed 50-second timeout applies here.
			cmd.CommandTimeout  = 50;

			strParam = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
			strParam.Value = moduleName;
			cmd.Parameters.Add(strParam);

			strParam = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
			strParam.Value = Enum.GetName(typeof(MasterTables), tableName);
			cmd.Parameters.Add(strParam);

			strParam = new SqlParameter("@RowID", SqlDbType.UniqueIdentifier);
			strParam.Value = rowID;
			cmd.Parameters.Add(strParam);
			
			try
			{
				connObj = new SqlConnection(schedulerConn);
				connObj.Open();
				cmd.Connection = connObj;
				reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);

				while(reader.Read())
				{
					if(reader[0] != DBNull.Value)
					{
						lockID = Convert.ToString(reader[0]);
					}
				}
			}
			finally
			{
				if(reader!= null)
					reader.Close();
				if(connObj != null)
					connObj.Dispose();
			}
			return lockID;
		}


		//
		// GetUserName Methods
		//
		public static string GetUserName(string UserID, SchedulerConfiguration config)
		{
			// UserID must be a Guid string in both schemas. On FENMERO the name comes from a procedure
			// in the FENMERO database; otherwise it comes from the Users table in the Braberen
			// database.
			if (config.UseFENMEROSchema)
				return GetUserNameV2(new Guid(UserID), config);
			else
				return GetUserName(new Guid(UserID), config);
		}

		private static string GetUserNameV2(Guid UserID, SchedulerConfiguration config)
		{
			string userName = string.Empty;
			SqlCommand queryCmd;
			SqlDataReader queryReader = null;
			SqlConnection queryConn = null;

			try
			{
				queryConn = new SqlConnection(config.FENMEROConnectionString);
				queryConn.Open();
				// The command is created after Open on the same connection, so a failed Open skips
				// the query and returns string.Empty.
				queryCmd = new SqlCommand("GetUserNameByUserID", queryConn);
				queryCmd.CommandType = CommandType.StoredProcedure;
				queryCmd.CommandTimeout = config.CommandTimeOut;
				

				SqlParameter cmdParameter = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
				cmdParameter.Value = UserID;
				queryCmd.Parameters.Add(cmdParameter);

				queryReader = queryCmd.ExecuteReader();

				// Only the first row is read. A missing user or a null name leaves string.Empty,
				// and the dialogs then show an empty name.
				if(queryReader.Read() && queryReader["UserName"]!=DBNull.Value)
				{
					userName = Convert.ToString(queryReader["UserName"]);
				}
			}
			catch {}
			finally
			{
				if (queryReader != null)
					queryReader.Close();
				if (queryConn != null)
				{
					queryConn.Close();
					queryConn.Dispose();
				}
			}

			return userName;
		}

		private static string GetUserName(Guid UserID, SchedulerConfiguration config)
		{
			string userName = string.Empty;
			string strQuery;
			SqlCommand queryCmd;
			SqlDataReader queryReader = null;
			SqlConnection queryConn = null;

			try
			{
				// The Guid schema keeps users in a separate Braberen database, not in the
				// scheduler database.
				queryConn = new SqlConnection(config.BraberenConnectionString);
				queryConn.Open();
				strQuery = "SELECT UserName FROM Users WHERE UserID = @UserID";
				queryCmd = new SqlCommand(strQuery, queryConn);
				queryCmd.CommandTimeout = config.CommandTimeOut;

				SqlParameter cmdParameter = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
				cmdParameter.Value = UserID;
				queryCmd.Parameters.Add(cmdParameter);

				queryReader = queryCmd.ExecuteReader();

				if(queryReader.Read() && queryReader["UserName"]!=DBNull.Value)
				{
					userName = Convert.ToString(queryReader["UserName"]);
				}
			}
			catch {}
			finally
			{
				if (queryReader != null)
					queryReader.Close();
				if (queryConn != null)
				{
					queryConn.Close();
					queryConn.Dispose();
				}
			}

			return userName;
		}

		private static string GetUserName(string UserID, string brabeRenConn, bool UseFENMEROSchema)
		{
			// The name of the brabeRenConn parameter is misleading here. With the flag set, the
			// same string is used as the FENMERO connection.
			if (UseFENMEROSchema)
				return GetUserNameV2(new Guid(UserID), brabeRenConn);
			else
				return GetUserName(new Guid(UserID), brabeRenConn);
		}

		private static string GetUserNameV2(Guid UserID, string FENMEROConnectionString)
		{
			string userName = string.Empty;
			SqlCommand queryCmd;
			SqlDataReader queryReader = null;
			SqlConnection queryConn = null;

			try
			{
				queryConn = new SqlConnection(FENMEROConnectionString);
				queryConn.Open();
				queryCmd = new SqlCommand("GetUserNameByUserID", queryConn);
				queryCmd.CommandType = CommandType.StoredProcedure;
				// A fixed 900-second timeout applies, matching the FENMERO lock lookup.
				queryCmd.CommandTimeout = 900;
				

				SqlParameter cmdParameter = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
				cmdParameter.Value = UserID;
				queryCmd.Parameters.Add(cmdParameter);

				queryReader = queryCmd.ExecuteReader();

				if(queryReader.Read() && queryReader["UserName"]!=DBNull.Value)
				{
					userName = Convert.ToString(queryReader["UserName"]);
				}
			}
			catch {}
			finally
			{
				if (queryReader != null)
					queryReader.Close();
				if (queryConn != null)
				{
					queryConn.Close();
					queryConn.Dispose();
				}
			}

			return userName;
		}

		private static string GetUserName(Guid UserID, string brabeRenConn)
		{
			string userName = string.Empty;
			string strQuery;
			SqlCommand queryCmd;
			SqlDataReader queryReader = null;
			SqlConnection queryConn = null;

			try
			{
				queryConn = new SqlConnection(brabeRenConn);
				queryConn.Open();
				strQuery = "SELECT UserName FROM Users WHERE UserID = @UserID";
				queryCmd = new SqlCommand(strQuery, queryConn);
				// A fixed 50-second timeout applies, matching the Guid lock lookup.
				queryCmd.CommandTimeout = 50;

				SqlParameter cmdParameter = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
				cmdParameter.Value = UserID;
				queryCmd.Parameters.Add(cmdParameter);

				queryReader = queryCmd.ExecuteReader();

				if(queryReader.Read() && queryReader["UserName"]!=DBNull.Value)
				{
					userName = Convert.ToString(queryReader["UserName"]);
				}
			}
			catch {}
			finally
			{
				if (queryReader != null)
					queryReader.Close();
				if (queryConn != null)
				{
					queryConn.Close();
					queryConn.Dispose();
				}
			}

			return userName;
		}

		private const string IXRARA_TABLE = "IxraRaTable";
		/// <summary>
		/// These names are used only by the Guid-key request and release; the FENMERO paths call the
		/// unprefixed procedures.
		/// </summary>
		private const string SP_REQUEST_LOCK = "MP_RequestLock";
		private const string SP_RELEASE_LOCK = "MP_ReleaseLock";
	}
}
