/*
 * Records inventory transactions against work orders and looks up general ledger account numbers,
 * each in two ways chosen by the scheduler configuration's UseFENMEROSchema flag. With the flag
 * set, the code calls stored procedures on a connection from GetFENMEROConn and takes integer item
 * IDs. Otherwise it runs inline SQL against the scheduler connection string and the shared
 * m_oConn, and item IDs are GUIDs. In the flagged path and in the integer account lookup, errors
 * are caught and shown in an ErrorHandler dialog instead of reaching the caller.
 */
namespace ZALDETIA.InventoryManager
{
    using ZALDETIA.Errorhandler;
    using ZALDETIA.SchedulerNET;
    using System;
    using System.Collections;
    using System.Data;
    using System.Data.SqlClient;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public partial class RemoteDataAccess
    {
        /// <summary>
        /// For each work order the lookup returns for the transaction's item, sets
        /// transaction.WorkOrderID and calls SaveTransaction, unless that work order already has a
        /// ChangedDate dated today. The same transaction object is reused, so after the call
        /// WorkOrderID holds the last work order that was saved, or its earlier value if none was.
        /// </summary>
        public void CreateJournalForWONotYetRelease(ITransaction transaction)
        {
            // Declared outside both branches and reset for each work order, so a date read for
            // one work order does not carry into the check for the next.
            DateTime changedDate = DateTime.MinValue;
            if (this.m_oSchedulerConfig.UseFENMEROSchema)
            {
                SqlConnection connection = null;
                SqlCommand selectCommand = null;
                SqlDataReader reader = null;
                string workOrderID = "";
                try
                {
                    connection = this.GetFENMEROConn();
                    selectCommand = new SqlCommand("CreateJournalForWONotYetRelease", connection);
                    selectCommand.CommandType = CommandType.StoredProcedure;
                    // ItemID must be an integer string here; a non-numeric value makes
                    // Convert.ToInt32 throw, which the catch below turns into a dialog with
                    // nothing saved.
                    this.CreateParams(ref selectCommand, "@PartID", SqlDbType.Int, Convert.ToInt32(transaction.ItemID));
                    this.SetCommandTimeout(ref selectCommand);
                    reader = selectCommand.ExecuteReader();
                    while (reader.Read())
                    {
                        workOrderID = "";
                        changedDate = DateTime.MinValue;
                        if (reader["WorkOrderID"] != DBNull.Value)
                        {
                            // The work order ID is taken from the WorkOrderID column.
                            workOrderID = Convert.ToString(reader["WorkOrderID"]);
                        }
                        if (reader["ChangedDate"] != DBNull.Value)
                        {
                            changedDate = (DateTime)reader["ChangedDate"];
                        }
                        // A row is saved when it has no ChangedDate (left at MinValue) or its date
                        // differs from today's. For example, with today as the 10th, a ChangedDate
                        // on the 9th is saved, one at 08:00 on the 10th is skipped, and a null one
                        // is saved.
                        if ((changedDate.Date != this.GetDateAndTime().Date) || (changedDate == DateTime.MinValue))
                        {
                            transaction.WorkOrderID = workOrderID;
                            this.SaveTransaction(transaction);
                        }
                    }
                }
                catch (System.Exception exception)
                {
                    // The exception is shown and swallowed, so the caller cannot tell a failure
                    // from a part with no work orders; rows handled before the failure are not
                    // undone here.
                    ErrorHandler handler = new ErrorHandler(exception);
                    handler.ShowDialog();
                    handler.Dispose();
                }
                finally
                {
                    // Reader and connection are released whether the loop finished or threw,
                    // reader first because it reads through that connection.
                    if (reader != null)
                    {
                        reader.Close();
                        reader.Dispose();
                    }
                    if (connection != null)
                    {
                        connection.Close();
                        connection.Dispose();
                    }
                }
            }
            else
            {
                ArrayList workOrderIDs = new ArrayList();
                // Selects work orders with master schedule Status 0 and a non-null StartDate on or
                // before today (a day difference of 0 or more), whose assembly sequence uses an
                // assembly that has the given part as a child.
                string sql = "SELECT WorkOrderID FROM WorkOrders WHERE WorkOrderID IN (SELECT WorkOrderToMasterSchedule.WorkOrderID FROM WorkOrderToMasterSchedule INNER JOIN AssemblySequence ON WorkOrderToMasterSchedule.WorkOrderID = AssemblySequence.WorkOrderID INNER JOIN Assembly ON AssemblySequence.AssemblyID = Assembly.AssmID INNER JOIN Part ON Assembly.AssmID = Part.ParentAssmID WHERE Part.PartID = @PartID AND WorkOrderToMasterSchedule.Status = 0 AND (DATEDIFF(day, WorkOrderToMasterSchedule.StartDate, GETDATE()) >= 0) AND WorkOrderToMasterSchedule.StartDate IS NOT NULL)";
                SqlConnection schedulerConnection = new SqlConnection(this.m_sSchedulerConnString);
                // This connection and its reader are closed in the finally block; an exception
                // in this branch is not caught here.
                SqlDataReader workOrderReader = null;
                try
                {
                    schedulerConnection.Open();
                    SqlCommand workOrderCommand = new SqlCommand(sql, schedulerConnection);
                    // The item ID is passed as its string form; SQL Server converts it to the
                    // column's type when comparing.
                    workOrderCommand.Parameters.AddWithValue("@PartID", transaction.ItemID.ToString());
                    workOrderCommand.CommandTimeout = this.CommandTimeOut;
                    workOrderReader = workOrderCommand.ExecuteReader();
                    // All IDs are collected and the scheduler connection is closed before any
                    // per-work-order query runs, so no reader on it stays open during the saves.
                    while (workOrderReader.Read())
                    {
                        if (workOrderReader["WorkOrderID"] != DBNull.Value)
                        {
                            workOrderIDs.Add(Convert.ToString(workOrderReader["WorkOrderID"]));
                        }
                    }
                }
                finally
                {
                    if (workOrderReader != null)
                    {
                        workOrderReader.Close();
                    }
                    schedulerConnection.Close();
                    schedulerConnection.Dispose();
                }
                if (workOrderIDs.Count != 0)
                {
                    for (int i = 0; i < workOrderIDs.Count; i++)
                    {
                        changedDate = DateTime.MinValue;
                        sql = "SELECT ChangedDate FROM InventoryTransaction WHERE ItemID = @ItemID AND WorkOrderID = @WorkOrderID";
                        // This runs on the shared m_oConn, which this method never opens, so the
                        // caller must have it open beforehand.
                        SqlCommand dateCommand = new SqlCommand(sql, this.m_oConn);
                        dateCommand.Parameters.AddWithValue("@ItemID", transaction.ItemID.ToString());
                        dateCommand.Parameters.AddWithValue("@WorkOrderID", Convert.ToString(workOrderIDs[i]));
                        dateCommand.CommandTimeout = this.CommandTimeOut;
                        SqlDataReader dateReader = dateCommand.ExecuteReader();
                        // If several transaction rows match, the last non-null ChangedDate read is
                        // the one tested; nulls leave the previous value in place.
                        while (dateReader.Read())
                        {
                            if (dateReader["ChangedDate"] != DBNull.Value)
                            {
                                changedDate = (DateTime)dateReader["ChangedDate"];
                            }
                        }
                        // The reader is closed before the next query on m_oConn, because a
                        // SqlConnection without multiple active result sets allows only one open
                        // reader.
                        dateReader.Close();
                        if ((changedDate.Date != this.GetDateAndTime().Date) || (changedDate == DateTime.MinValue))
                        {
                            transaction.WorkOrderID = Convert.ToString(workOrderIDs[i]);
                            this.SaveTransaction(transaction);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Picks the overload by schema flag. ItemID must parse as an integer or as a GUID to
        /// match, and a parse failure throws here, outside any handler, to the caller.
        /// </summary>
        public string GetGLAccountNumber(string ItemID, string BranchName)
        {
            if (this.m_oSchedulerConfig.UseFENMEROSchema)
            {
                return this.GetGLAccountNumber(Convert.ToInt32(ItemID), BranchName);
            }
            return this.GetGLAccountNumber(new Guid(ItemID), BranchName);
        }

        /// <summary>
        /// The lock on this instance lets only one account lookup run at a time. The result is the
        /// GLAccountNumber of the last row returned, with a null column giving an empty string. No
        /// rows, or an error caught and shown in a dialog, also give an empty string unless earlier
        /// rows were read.
        /// </summary>
        private string GetGLAccountNumber(int ItemID, string BranchName)
        {
            string result;
            lock (this)
            {
                string accountNumber = string.Empty;
                SqlConnection connection = null;
                SqlCommand selectCommand = null;
                SqlDataReader reader = null;
                try
                {
                    connection = this.GetFENMEROConn();
                    selectCommand = new SqlCommand("GetGLAccountNumber", connection);
                    selectCommand.CommandType = CommandType.StoredProcedure;
                    // The stored procedure names the item parameter @ItemMasterID, and the integer
                    // overload passes the item ID into it.
                    this.CreateParams(ref selectCommand, "@ItemMasterID", SqlDbType.Int, ItemID);
                    this.CreateParams(ref selectCommand, "@BranchName", SqlDbType.VarChar, BranchName);
                    this.SetCommandTimeout(ref selectCommand);
                    reader = selectCommand.ExecuteReader();
                    while (reader.Read())
                    {
                        if (reader["GLAccountNumber"] != DBNull.Value)
                        {
                            accountNumber = Convert.ToString(reader["GLAccountNumber"]);
                        }
                        else
                        {
                            accountNumber = string.Empty;
                        }
                    }
                }
                catch (System.Exception exception)
                {
                    ErrorHandler handler = new ErrorHandler(exception);
                    handler.ShowDialog();
                    handler.Dispose();
                }
                finally
                {
                    if (reader != null)
                    {
                        reader.Close();
                        reader.Dispose();
                    }
                    if (connection != null)
                    {
                        connection.Close();
                        connection.Dispose();
                    }
                }
                result = accountNumber;
            }
            return result;
        }

        /// <summary>
        /// Queries ItemLocation on m_oConn with the branch table taken from the scheduler database
        /// named in m_sSchedulerDatabase. Because the WHERE tests br.Name, only locations whose
        /// branch matched the join and has that name are returned. Unlike the integer overload,
        /// errors are not caught and reach the caller.
        /// </summary>
        private string GetGLAccountNumber(Guid ItemID, string BranchName)
        {
            string result;
            lock (this)
            {
                // The shared connection is opened under the lock, so a concurrent lookup on this
                // instance cannot close it while this query is running.
                this.OpenConnection();
                string accountNumber = string.Empty;
                string cmdText = "SELECT GLAccountNumber FROM ItemLocation LEFT OUTER JOIN " + this.m_sSchedulerDatabase + ".dbo.Branch br ON br.BranchID = ItemLocation.BranchID WHERE ItemMasterID = @ItemMasterID AND br.Name = @BranchName";
                SqlCommand command = new SqlCommand(cmdText, this.m_oConn);
                // The GUID is passed in its string form for SQL Server to convert.
                command.Parameters.AddWithValue("@ItemMasterID", ItemID.ToString());
                command.Parameters.AddWithValue("@BranchName", BranchName.ToString());
                command.CommandTimeout = this.CommandTimeOut;
                SqlDataReader reader = null;
                try
                {
                    reader = command.ExecuteReader();
                    // As in the integer overload, the last row's value is returned and a null
                    // column gives an empty string.
                    while (reader.Read())
                    {
                        if (reader["GLAccountNumber"] != DBNull.Value)
                        {
                            accountNumber = Convert.ToString(reader["GLAccountNumber"]);
                        }
                        else
                        {
                            accountNumber = string.Empty;
                        }
                    }
                }
                finally
                {
                    // The reader and the connection are closed even if the query throws.
                    if (reader != null)
                    {
                        reader.Close();
                    }
                    this.CloseConnection();
                }
                result = accountNumber;
            }
            return result;
        }

        /// <summary>
        /// Delegates to the four-argument overload with true as its final argument.
        /// </summary>
        public void SaveInventoryItem(InventoryItem OriginalItem, InventoryItem NewItem, ITransaction transaction)
        {
            this.SaveInventoryItem(OriginalItem, NewItem, transaction, true);
        }
    }
}
