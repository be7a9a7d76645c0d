/*
 * Manages row locks held in the database through stored procedures: it requests a lock on one row
 * of a purchase order, assembly sequence or purchased part, releases a lock by ID, looks up an
 * existing lock ID and turns a user ID into a display name. The configuration-based RequestLock
 * opens its own connection through the private string overload, which then runs the
 * connection-level overload. When no lock is granted, it may release the holder's lock and retry
 * once, either silently for the same computer or after the user confirms in a dialog. Release and
 * user-name lookups follow the same layering: configuration, then connection string, then open
 * connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Net;
using ZALDETIA.SchedulerNET.Data;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Data
{
    /// <summary>
    /// All members are static, and an instance carries no state.
    /// </summary>
    public class IxraRa
    {
        #region Constant
        private const string IXRARA_TABLE = "IxraRaTable";
        private const string SP_REQUEST_LOCK = "MP_RequestLock";
        private const string SP_RELEASE_LOCK = "MP_ReleaseLock";
        #endregion

        #region Constructor
        public IxraRa()
        { }
        #endregion

        #region Method
        /// <summary>
        /// Sends this computer's name and first resolved address along with the user, module and
        /// table name, then puts rowID into the one ID parameter that matches the table and -1 into
        /// the other two. conDB must already be open; the command runs on it and the reader is
        /// closed before returning, but the connection is left to the caller. A row whose first
        /// column is not null means the lock was granted; a null first column means another lock
        /// exists, and that row's host, user, time and existing lock ID are returned instead.
        /// </summary>
        public static LockInfo RequestLock(SqlConnection conDB, Guid userID, string moduleName,
            MasterTables tableName, int rowID, double lockExpiration)
        {
            // Set the HostName and HostIP
            string s_HostName = Dns.GetHostName();
            string s_HostIP = null;
            // Dns.GetHostEntry throws if the name cannot be resolved, so a lookup failure stops
            // the request before any database call; with an empty address list the IP stays null.
            IPHostEntry ipEntry = Dns.GetHostEntry(s_HostName);
            if (ipEntry.AddressList.Length > 0)
            {
                s_HostIP = ipEntry.AddressList[0].ToString();
            }

            // Create parameters for the stored procedure
            SqlCommand cmdSQL = new SqlCommand("RequestLock");
            cmdSQL.CommandType = CommandType.StoredProcedure;

            SqlParameter param = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
            param.Value = userID;
            cmdSQL.Parameters.Add(param);

            param = new SqlParameter("@HostName", SqlDbType.VarChar, 100);
            param.Value = s_HostName;
            cmdSQL.Parameters.Add(param);

            param = new SqlParameter("@HostIP", SqlDbType.VarChar, 15);
            param.Value = s_HostIP;
            cmdSQL.Parameters.Add(param);

            param = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
            param.Value = moduleName;
            cmdSQL.Parameters.Add(param);

            param = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
            // The enum member's name is sent as text, so renaming a MasterTables member changes
            // the value the procedure receives.
            param.Value = System.Enum.GetName(typeof(MasterTables), tableName);
            cmdSQL.Parameters.Add(param);

            // Exactly one of the three ID parameters carries rowID; for example, PurchasedPart
            // with rowID 42 sends @PurchasedPartID 42, @PurchaseOrderID -1 and @AssemblyInstanceID
            // -1. A value outside the three enum members adds none of them.
            switch (tableName)
            {
                case MasterTables.AssemblySequence:
                    param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                    param.Value = rowID;
                    cmdSQL.Parameters.Add(param);
                    break;
                case MasterTables.PurchasedPart:
                    param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                    param.Value = rowID;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);
                    break;
                case MasterTables.PurchaseOrder:
                    param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                    param.Value = rowID;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);
                    break;
            }

            // A zero or negative expiration leaves @LockExpiration out of the call entirely rather
            // than sending the value.
            if (lockExpiration > 0)
            {
                param = new SqlParameter("@LockExpiration", SqlDbType.Float);
                param.Value = lockExpiration;
                cmdSQL.Parameters.Add(param);
            }

            SqlDataReader dr = null;
            int s_lockID = 0;
            LockInfo li = new LockInfo();
            try
            {
                // Submit procedure
                cmdSQL.Connection = conDB;
                dr = cmdSQL.ExecuteReader();
                // Every returned row overwrites the result, so when there are several rows the
                // last one decides the outcome.
                while (dr.Read())
                {
                    if (dr[0] != DBNull.Value)
                    {
                        s_lockID = Convert.ToInt32(dr[0]);
                        // In the granted case the host fields keep this computer's values set
                        // above.
                        li.ExistingLockID = 0;  //No existing locking id.
                    }
                    else   //if dr[0] is NULL, then no row is returned because the table has been locked.
                    {
                        s_HostIP = Convert.ToString(dr["HostIP"]);
                        s_HostName = Convert.ToString(dr["HostName"]);
                        li.ExistingLockID = Convert.ToInt32(dr["ExistingLockID"]);
                    }
                    // These are read in both branches, and the direct cast requires LockTime to be
                    // non-null in every returned row.
                    li.LockTime = (DateTime)dr["LockTime"];
                    li.UserID = Convert.ToString(dr["UserID"]);
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                if (dr != null) //avoid DataReader an open or closed reader exists for this command error when an exception has been thrown
                    dr.Close();
            }
            // If the call returns no rows, LockID stays zero and the host fields keep
            // this computer's values.
            li.HostIP = s_HostIP;
            li.HostName = s_HostName;
            li.LockID = s_lockID;
            return li;
        }
        /// <summary>
        /// Requests a lock from IxraRa SQL table.
        /// </summary>
        private static LockInfo RequestLock(string lockConn, Guid userID, string moduleName,
            MasterTables tableName, int rowID, double lockExpiration)
        {
            // Owns the connection for this single call and disposes it when the connection-level
            // overload returns or throws.
            using (SqlConnection conDB = new SqlConnection(lockConn))
            {
                conDB.Open();
                return RequestLock(conDB, userID, moduleName, tableName, rowID, lockExpiration);
            }
        }

        /// <summary>
        /// Requests a lock from IxraRa SQL table.
        /// </summary>
        public static LockInfo RequestLock(SchedulerConfiguration config, Guid userID, string moduleName,
           MasterTables tableName, int rowID, bool allowUnlock, bool autoUnlock, bool HideDialog)
        {
            // LockID 0 after the first request means no lock was granted. At most one release and
            // retry follows, and whatever the retry returns is handed back without another check,
            // so callers must test LockID themselves.
            LockInfo li;
            double lockExpiration = config.RowLockExpiration;
            string conn = config.FENMEROConnectionString;

            li = IxraRa.RequestLock(conn, userID, moduleName, tableName, rowID, lockExpiration);
            if (li.LockID == 0)//Locked
            {
                string user = "";
                // A silent release needs both autoUnlock and a matching host name; if autoUnlock
                // is set but the host differs, the decision falls through to the allowUnlock
                // check.
                if (autoUnlock && Dns.GetHostName() == li.HostName)//unlock automatically for the same computer
                {
                    IxraRa.ReleaseLock(conn, li.ExistingLockID);
                    li = IxraRa.RequestLock(conn, userID, moduleName, tableName, rowID, lockExpiration);
                }
                else if (allowUnlock && li.ExistingLockID != 0) //unlock by confirming 
                {
                    // With HideDialog set this branch does nothing, so the held lock stays in
                    // place and the failed LockInfo is returned.
                    if (!HideDialog)//Some condition we do not want to show dialog of FENMERO has to do it, ie, Locking is locked when other users finish a record.
                    {
                        user = GetUserName(li.UserID, config);
                        // Only a Yes answer releases the other lock and retries; No returns the
                        // failed result unchanged.
                        if (ZALDETIABox.Show(user + " locked this record at " + li.LockTime.ToString() + ".\n" +
                            "Do you want to unlock this record?", "Confirm", System.Windows.Forms.MessageBoxButtons.YesNo) ==
                            System.Windows.Forms.DialogResult.Yes)
                        {
                            IxraRa.ReleaseLock(conn, li.ExistingLockID);
                            li = IxraRa.RequestLock(conn, userID, moduleName, tableName, rowID, lockExpiration);
                        }
                    }
                }
                else
                {
                    // Reached when unlocking is not allowed or no existing lock ID came back; the
                    // user is only informed and is never offered a release.
                    if (!HideDialog)
                    {
                        user = GetUserName(li.UserID, config);
                        ZALDETIABox.Show(user + " locked this record at " + li.LockTime.ToString(), "Information");
                    }
                }
            }

            return li;
        }
        /// <summary>
        /// Release lock by specific id
        /// </summary>
        public static void ReleaseLock(SchedulerConfiguration config, int lockID)
        {
            // Uses the same connection string as the configuration-based RequestLock.
            IxraRa.ReleaseLock(config.FENMEROConnectionString, lockID);
        }

        /// <summary>
        /// Release lock by specific id
        /// </summary>
        public static void ReleaseLock(string lockConn, int lockID)
        {
            // Opens a dedicated connection for the release and disposes it afterwards.
            using (SqlConnection conDB = new SqlConnection(lockConn))
            {
                conDB.Open();
                ReleaseLock(conDB, lockID, "ReleaseLock");
            }
        }
        /// <summary>
        /// Release lock by specific id
        /// </summary>
        public static void ReleaseLock(SqlConnection connection, int lockID)
        {
            // The connection must already be open, and it stays open after the call.
            ReleaseLock(connection, lockID, "ReleaseLock");
        }
        /// <summary>
        /// Release lock by specific id.
        /// </summary>
        /// <param name="connection">Connection to use.</param>
        /// <param name="lockID">Lock ID</param>
        /// <param name="sqlProcedure">Name of SQL procedure to call.</param>
        private static void ReleaseLock(SqlConnection connection, int lockID, string sqlProcedure)
        {
            // Both public callers pass the procedure name ReleaseLock. The command is disposed but
            // the connection is not, and any SQL error propagates to the caller.
            using (SqlCommand releaseLockCmd = new SqlCommand(sqlProcedure, connection))
            {
                releaseLockCmd.CommandType = CommandType.StoredProcedure;
                releaseLockCmd.Parameters.AddWithValue("@LockID", Convert.ToInt32(lockID));
                releaseLockCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns the LockId if the underline row is locked. Otherwise, returns string.Empty.
        /// </summary>
        public static string GetExistingLockID(SchedulerConfiguration config, string moduleName,
            MasterTables tableName, int rowID)
        {
            // The parameters mirror RequestLock without the user and host fields, and rowID is
            // mapped to an ID by table in the same way. Each row with a non-null first column
            // replaces the result, so the last such value wins; no rows, or only nulls, leave the
            // empty string.
            string s_lockID = string.Empty;
            using (SqlCommand cmdSQL = new SqlCommand("GetExistingLockID"))
            {
                cmdSQL.CommandType = CommandType.StoredProcedure;
                // Uses the configured timeout, whereas the connection-string overload below uses a
                // fixed 900 seconds.
                cmdSQL.CommandTimeout = config.CommandTimeOut;

                SqlParameter param = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
                param.Value = moduleName;
                cmdSQL.Parameters.Add(param);

                param = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
                param.Value = System.Enum.GetName(typeof(MasterTables), tableName);
                cmdSQL.Parameters.Add(param);

                switch (tableName)
                {
                    case MasterTables.AssemblySequence:
                        param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                        param.Value = -1;
                        cmdSQL.Parameters.Add(param);

                        param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                        param.Value = -1;
                        cmdSQL.Parameters.Add(param);

                        param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                        param.Value = rowID;
                        cmdSQL.Parameters.Add(param);
                        break;
                    case MasterTables.PurchasedPart:
                        param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                        param.Value = rowID;
                        cmdSQL.Parameters.Add(param);

                        param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                        param.Value = -1;
                        cmdSQL.Parameters.Add(param);

                        param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                        param.Value = -1;
                        cmdSQL.Parameters.Add(param);
                        break;
                    case MasterTables.PurchaseOrder:
                        param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                        param.Value = -1;
                        cmdSQL.Parameters.Add(param);

                        param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                        param.Value = rowID;
                        cmdSQL.Parameters.Add(param);

                        param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                        param.Value = -1;
                        cmdSQL.Parameters.Add(param);
                        break;
                }

                // The connection is opened only after the command is fully built, and it is
                // disposed along with the reader even if reading throws.
                using (SqlConnection conn = new SqlConnection(config.FENMEROConnectionString))
                {
                    conn.Open();
                    cmdSQL.Connection = conn;
                    using (SqlDataReader dr = cmdSQL.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            if (dr[0] != DBNull.Value)
                                s_lockID = dr[0].ToString();
                        }
                    }
                }
            }

            return s_lockID;
        }

        /// <summary>
        /// Returns the LockId if the underline row is locked. Otherwise, returns string.Empty.
        /// </summary>
        public static string GetExistingLockID(string FENMEROConnection, string moduleName,
            MasterTables tableName, int rowID)
        {
            // Runs the same query as the configuration overload, but cleanup is done by hand in
            // the finally block instead of with using blocks.
            SqlConnection connection = null;
            SqlDataReader dr = null;
            string s_lockID = string.Empty;
            SqlCommand cmdSQL = new SqlCommand("GetExistingLockID");

            cmdSQL.CommandType = CommandType.StoredProcedure;
            // 900 seconds, that is 15 minutes.
            cmdSQL.CommandTimeout = 900;

            SqlParameter param = new SqlParameter("@ModuleName", SqlDbType.VarChar, 100);
            param.Value = moduleName;
            cmdSQL.Parameters.Add(param);

            param = new SqlParameter("@TableName", SqlDbType.VarChar, 50);
            param.Value = System.Enum.GetName(typeof(MasterTables), tableName);
            cmdSQL.Parameters.Add(param);

            switch (tableName)
            {
                case MasterTables.AssemblySequence:
                    param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                    param.Value = rowID;
                    cmdSQL.Parameters.Add(param);
                    break;
                case MasterTables.PurchasedPart:
                    param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                    param.Value = rowID;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);
                    break;
                case MasterTables.PurchaseOrder:
                    param = new SqlParameter("@PurchasedPartID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@PurchaseOrderID", SqlDbType.Int);
                    param.Value = rowID;
                    cmdSQL.Parameters.Add(param);

                    param = new SqlParameter("@AssemblyInstanceID", SqlDbType.Int);
                    param.Value = -1;
                    cmdSQL.Parameters.Add(param);
                    break;
            }

            try
            {
                connection = new SqlConnection(FENMEROConnection);
                connection.Open();
                cmdSQL.Connection = connection;
                dr = cmdSQL.ExecuteReader();
                while (dr.Read())
                {
                    if (dr[0] != DBNull.Value)
                    {
                        s_lockID = Convert.ToString(dr[0]);
                    }
                }
            }
            finally
            {
                if (dr != null)
                {
                    dr.Close();
                }

                #region Connection closing

                // This is null only if creating the connection threw; otherwise the connection is
                // closed and disposed whether or not the query succeeded.
                if (connection != null)
                {
                    connection.Close();
                    connection.Dispose();
                }
                #endregion
            }

            return s_lockID;
        }

        /// <summary>
        /// Opens a connection from the configuration and delegates to the connection-level overload
        /// with the configured timeout; the connection is disposed on return.
        /// </summary>
        public static string GetUserName(string UserID, SchedulerConfiguration config)
        {
            using (SqlConnection connection = new SqlConnection(config.FENMEROConnectionString))
            {
                connection.Open();
                return GetUserName(UserID, connection, config.CommandTimeOut);
            }
        }

        /// <summary>
        /// Gets the name of the user by guid.
        /// </summary>
        /// <param name="UserID">ID of the user to get name of.</param>
        /// <param name="brabeRenConnectionString">brabeRenConnectionString to use.</param>
        /// <param name="sqlTimeout">SQL timeout to use.</param>
        /// <returns>The name of the user</returns>
        public static string GetUserName(string UserID, string brabeRenConnectionString, int sqlTimeout)
        {
            // Works like the configuration overload but takes the connection string and timeout
            // directly.
            using (SqlConnection connection = new SqlConnection(brabeRenConnectionString))
            {
                connection.Open();
                return GetUserName(UserID, connection, sqlTimeout);
            }
        }

        /// <summary>
        /// Gets the name of the user by guid.
        /// </summary>
        /// <param name="userID">ID of the user to get name for.</param>
        /// <param name="connection">Connection to use.</param>
        /// <param name="sqlTimeout">SQL timeout to use.</param>
        /// <returns>The name of the user</returns>
        public static string GetUserName(string userID, SqlConnection connection, int sqlTimeout)
        {
            // Never throws for lookup problems: a userID that is not a GUID string, a failing
            // procedure call, or a null or DBNull scalar all lead to the result Unspecified.
            string userName = string.Empty;

            // Wrapping in a try catch here so we don't have an issue if there 
            // are is a user from an anonymous page.
            try
            {
                using (SqlCommand getUserNameCmd = new SqlCommand("GetUserName", connection))
                {
                    getUserNameCmd.CommandType = CommandType.StoredProcedure;
                    getUserNameCmd.CommandTimeout = sqlTimeout;
                    // new Guid throws for null or malformed text, and the empty catch below
                    // absorbs that.
                    getUserNameCmd.Parameters.AddWithValue("@UserID", new Guid(userID));

                    // Convert.ToString yields an empty string for a null or DBNull scalar, which
                    // the check below maps to Unspecified.
                    userName = Convert.ToString(getUserNameCmd.ExecuteScalar());
                }
            }
            catch
            {
            }

            // Return the username if it was found, otherwise return "Unspecified"
            if (!String.IsNullOrEmpty(userName))
                return userName;
            else
                return "Unspecified";
        }
        #endregion
    }
}
