/*
 * Writes a quote's workflow data to SQL Server and reads back every workflow not yet completed.
 * Tasks are saved one at a time, updating a matching row or inserting a new one, and each task's
 * Instance is set to the row ID the database returns. Notifications and task links are matched
 * against the rows already stored for the quote through a DataSet and a SqlCommandBuilder, while
 * steps are deleted and written again in full. The private save methods work on a connection the
 * caller has already opened, and link rows store task Instance values, so links saved after the
 * tasks get the IDs those inserts assigned. The public methods open their own connection from
 * sDataBaseLocation: one removes a quote's workflow from five tables and records the cancellation,
 * and the other builds the list of open workflows with their tasks, links, steps and
 * notifications.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL
    {
        /// <summary>
        /// The caller owns the open connection, and this method neither opens nor closes it.
        /// Deletes come first, then each task in quote.Tasks is upserted. When a task's loop pass
        /// ends, its Instance holds the ID of the row that was updated or inserted for it.
        /// </summary>
        private void SaveQuoteTasks(QuoteWFInfo quote,
                                    SqlConnection connection)
        {
            //Let's Delet tasks first
            if (quote.TasksToDelete.Count > 0)
            {
                // The IN list is built as text from the Instance values of the tasks to delete.
                // For example, Instances 12 and 15 give "DELETE FROM QuoteWFTasks WHERE ID IN (
                // 12, 15 )". The Count > 0 guard matters, because an empty list would leave "IN (
                // )", which SQL Server rejects. Cast<QuoteTask> throws InvalidCastException if the
                // collection holds any other type.
                SqlCommand sqlComand =
                    new SqlCommand("DELETE FROM QuoteWFTasks WHERE ID IN ( " + string.Join(", ",
                                       quote.TasksToDelete.Cast<QuoteTask>()
                                           .Select(oTaskToDelete => oTaskToDelete.Instance.ToString()).ToArray()) +
                                   " )", connection);
                sqlComand.CommandType = CommandType.Text;
                sqlComand.CommandTimeout = CommandTimeOut;

                sqlComand.ExecuteNonQuery();
                sqlComand.Dispose();
            }

            // Tasks are handled in TaskID order and, within the same TaskID, from the highest
            // Instance down. ToList fixes that order before any Instance is reassigned inside the
            // loop.
            foreach (QuoteTask oTask in quote.Tasks.OrderBy(t => t.TaskID).ThenByDescending(t => ((QuoteTask)t).Instance).ToList())
            {
                // This updates the row whose ID equals the task's Instance. If no row has that ID,
                // it falls back to a row of the same quote, task and line item that shares its Row
                // value. OUTPUT INSERTED.ID returns the ID of every row it changed.
                SqlCommand sqlComand = new SqlCommand(@"UPDATE QuoteWFTasks 
                             SET WorkflowGroupID = @WorkflowGroupID, 
                                 WorkflowStep    = @WorkflowStep, 
                                 StartDay        = @StartDay, 
                                 Length          = @Length, 
                                 BufferDays      = @BufferDays, 
                                 Row             = @Row, 
                                 StartDate       = @StartDate, 
                                 CompletedDate   = @CompletedDate, 
                                 Notes           = @Notes, 
                                 Required        = @Required, 
                                 Status          = @Status, 
                                 PercentComplete = @PercentComplete, 
                                 IsAdhoc         = @IsAdhoc, 
                                 Priority        = @Priority, 
                                 UnavailableDays = @UnavailableDays, 
                                 LineItemID      = @LineItemID, 
                                 QuoteID         = @QuoteID, 
                                 TaskID          = @TaskID,
                                 IsSilentProcess = @IsSilentProcess
                             OUTPUT INSERTED.ID 
                             WHERE ID = @ID OR
                                    (NOT EXISTS (SELECT ID FROM QuoteWFTasks WHERE ID = @ID) AND
                                     (Row = @Row AND 
                                      QuoteID = @QuoteID AND 
                                      TaskID = @TaskID AND 
                                      LineItemID = @LineItemID))",
                    connection);

                sqlComand.CommandType = CommandType.Text;
                sqlComand.CommandTimeout = CommandTimeOut;

                // The insert below rebuilds the same parameter set on a new command. AddWithValue
                // infers each SQL type from the .NET value, so changing a property's type changes
                // the parameter type too.
                sqlComand.Parameters.AddWithValue("@WorkflowGroupID", oTask.GroupID);
                sqlComand.Parameters.AddWithValue("@WorkflowStep", oTask.Step);
                sqlComand.Parameters.AddWithValue("@StartDay", oTask.StartDay);
                sqlComand.Parameters.AddWithValue("@Length", oTask.Length);
                sqlComand.Parameters.AddWithValue("@BufferDays", oTask.BufferDays);
                // @Row both sets the column and takes part in the fallback match. The fallback
                // therefore only finds a row whose stored Row already equals the task's current
                // Row.
                sqlComand.Parameters.AddWithValue("@Row", oTask.Row);

                // DateTime.MinValue on the task means no date, and it is stored as NULL rather
                // than as a literal minimum date.
                if (oTask.StartDate == DateTime.MinValue)
                    sqlComand.Parameters.AddWithValue("@StartDate", DBNull.Value);
                else
                    sqlComand.Parameters.AddWithValue("@StartDate", oTask.StartDate);

                if (oTask.CompletedDate == DateTime.MinValue)
                    sqlComand.Parameters.AddWithValue("@CompletedDate", DBNull.Value);
                else
                    sqlComand.Parameters.AddWithValue("@CompletedDate", oTask.CompletedDate);

                sqlComand.Parameters.AddWithValue("@Notes", oTask.Notes);
                sqlComand.Parameters.AddWithValue("@Required", oTask.Required);
                sqlComand.Parameters.AddWithValue("@Status", oTask.Status);
                sqlComand.Parameters.AddWithValue("@PercentComplete", oTask.PercentComplete);
                sqlComand.Parameters.AddWithValue("@IsAdhoc", oTask.IsAdHoc);
                sqlComand.Parameters.AddWithValue("@Priority", oTask.Priority);
                sqlComand.Parameters.AddWithValue("@UnavailableDays", oTask.UnavailableDays);


                // A task without a line item stores NULL. With the default ANSI_NULLS behaviour,
                // "LineItemID = NULL" in the fallback is never true, so such a task can only be
                // matched through its ID.
                if (oTask.LineItemID == Guid.Empty)
                    sqlComand.Parameters.AddWithValue("@LineItemID", DBNull.Value);
                else
                    sqlComand.Parameters.AddWithValue("@LineItemID", oTask.LineItemID);

                sqlComand.Parameters.AddWithValue("@QuoteID", oTask.QuoteID);
                sqlComand.Parameters.AddWithValue("@TaskID", oTask.TaskID);
                sqlComand.Parameters.AddWithValue("@IsSilentProcess", oTask.IsSilentProcess);
                // @ID is the task's current Instance. If no row has that ID, only the fallback on
                // Row, QuoteID, TaskID and LineItemID can match.
                sqlComand.Parameters.AddWithValue("@ID", oTask.Instance);

                // The value -1 stays in place when the UPDATE touches no row. If the fallback
                // matches several rows, all of them are updated and the last ID read becomes the
                // task's Instance.
                int id = -1;

                using (SqlDataReader dr = sqlComand.ExecuteReader())
                    while (dr.Read())
                        id = Convert.ToInt32(dr[0]);

                // A matched task skips the insert. Only tasks that no row matched reach the
                // INSERT.
                if (id != -1)
                {
                    oTask.Instance = id;
                    continue;
                }

                // The new row's ID comes from the database and is returned by OUTPUT INSERTED.ID.
                // Every column from the UPDATE is written except ID.
                sqlComand = new SqlCommand(@"INSERT INTO QuoteWFTasks (WorkflowGroupID, 
                                                               WorkflowStep, 
                                                               StartDay, 
                                                               Length, 
                                                               BufferDays, 
                                                               Row, 
                                                               StartDate, 
                                                               CompletedDate, 
                                                               Notes, 
                                                               Required, 
                                                               Status, 
                                                               PercentComplete, 
                                                               IsAdhoc, 
                                                               Priority, 
                                                               UnavailableDays, 
                                                               LineItemID, 
                                                               QuoteID, 
                                                               TaskID,
                                                               IsSilentProcess)
                                     OUTPUT INSERTED.ID
                                     VALUES (@WorkflowGroupID, 
                                             @WorkflowStep, 
                                             @StartDay, 
                                             @Length, 
                                             @BufferDays, 
                                             @Row, 
                                             @StartDate, 
                                             @CompletedDate, 
                                             @Notes, 
                                             @Required, 
                                             @Status, 
                                             @PercentComplete, 
                                             @IsAdhoc, 
                                             @Priority, 
                                             @UnavailableDays, 
                                             @LineItemID, 
                                             @QuoteID, 
                                             @TaskID,
                                             @IsSilentProcess)",
                    connection);
                sqlComand.CommandType = CommandType.Text;
                sqlComand.CommandTimeout = CommandTimeOut;

                sqlComand.Parameters.AddWithValue("@WorkflowGroupID", oTask.GroupID);
                sqlComand.Parameters.AddWithValue("@WorkflowStep", oTask.Step);
                sqlComand.Parameters.AddWithValue("@StartDay", oTask.StartDay);
                sqlComand.Parameters.AddWithValue("@Length", oTask.Length);
                sqlComand.Parameters.AddWithValue("@BufferDays", oTask.BufferDays);
                sqlComand.Parameters.AddWithValue("@Row", oTask.Row);

                if (oTask.StartDate == DateTime.MinValue)
                    sqlComand.Parameters.AddWithValue("@StartDate", DBNull.Value);
                else
                    sqlComand.Parameters.AddWithValue("@StartDate", oTask.StartDate);

                if (oTask.CompletedDate == DateTime.MinValue)
                    sqlComand.Parameters.AddWithValue("@CompletedDate", DBNull.Value);
                else
                    sqlComand.Parameters.AddWithValue("@CompletedDate", oTask.CompletedDate);

                sqlComand.Parameters.AddWithValue("@Notes", oTask.Notes);
                sqlComand.Parameters.AddWithValue("@Required", oTask.Required);
                sqlComand.Parameters.AddWithValue("@Status", oTask.Status);
                sqlComand.Parameters.AddWithValue("@PercentComplete", oTask.PercentComplete);
                sqlComand.Parameters.AddWithValue("@IsAdhoc", oTask.IsAdHoc);
                sqlComand.Parameters.AddWithValue("@Priority", oTask.Priority);
                sqlComand.Parameters.AddWithValue("@UnavailableDays", oTask.UnavailableDays);


                if (oTask.LineItemID == Guid.Empty)
                    sqlComand.Parameters.AddWithValue("@LineItemID", DBNull.Value);
                else
                    sqlComand.Parameters.AddWithValue("@LineItemID", oTask.LineItemID);

                sqlComand.Parameters.AddWithValue("@QuoteID", oTask.QuoteID);
                sqlComand.Parameters.AddWithValue("@TaskID", oTask.TaskID);
                sqlComand.Parameters.AddWithValue("@IsSilentProcess", oTask.IsSilentProcess);

                // The single returned ID becomes the task's Instance, so links saved after this
                // method point at the new row.
                using (SqlDataReader dr = sqlComand.ExecuteReader())
                    while (dr.Read())
                        oTask.Instance = Convert.ToInt32(dr[0]);
            }
        }


        /// <summary>
        /// The rows already stored for the quote are reconciled with oQuote.Notifications. A stored
        /// row with no matching notification gets Deleted set to true and stays in the table, a
        /// matching row is overwritten, and each unmatched notification becomes a new row.
        /// adapter.Update then writes all the changes in one call.
        /// </summary>
        private void SaveQuoteNotifications(QuoteWFInfo oQuote,
                                            SqlConnection pplusConn)
        {
            SqlCommand sqlComand = new SqlCommand(@"SELECT * from Notifications WHERE QuoteID = @QuoteID", pplusConn);
            sqlComand.CommandType = CommandType.Text;
            sqlComand.CommandTimeout = CommandTimeOut;
            sqlComand.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);

            // Constructing the SqlCommandBuilder attaches it to the adapter, and it generates the
            // INSERT and UPDATE commands from the SELECT. No variable is needed because the
            // adapter holds the builder. Generating UPDATE commands requires a primary key or
            // unique column in the selected table.
            SqlDataAdapter adapter = new SqlDataAdapter(sqlComand);
            new SqlCommandBuilder(adapter);
            DataSet myDataSet1 = new DataSet();
            // AddWithKey must be set before Fill so that the DataTable receives the table's key
            // information along with the rows.
            adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            adapter.Fill(myDataSet1, "Notifications");

            // existingNotifications is a working list: each notification matched to a stored row
            // is removed from it, so whatever remains after the row loop is new. allNotifications
            // keeps the full flattened set for rebuilding the tree at the end.
            NotificationList existingNotifications = new NotificationList();
            existingNotifications.AddRange(oQuote.Notifications);
            existingNotifications.UnbuildTree();
            NotificationList allNotifications = new NotificationList();
            allNotifications.AddRange(existingNotifications);

            foreach (DataRow dr in myDataSet1.Tables[0].Rows)
            {
                // The indexer returns null when no notification has this ID, and the branch below
                // relies on that. The (Guid) cast throws if the stored NotificationID is NULL.
                Notification updated = existingNotifications[(Guid) dr["NotificationID"]];

                // A row marked this way is still returned by the same SELECT on the next save and
                // is marked again unless a notification with its ID reappears.
                if (updated == null)
                    dr["Deleted"] = true;
                else
                {
                    existingNotifications.Remove(updated);
                    dr["AffectedTask"] = updated.AffectedTaskID;
                    dr["TriggeringTask"] = updated.TriggeringTaskID;
                    dr["TaskName"] = updated.TaskName;
                    dr["Action"] = updated.Action;
                    if (updated.OldDate != DateTime.MinValue)
                        dr["OldDate"] = updated.OldDate;
                    else
                        dr["OldDate"] = DBNull.Value;

                    if (updated.TargetDate != DateTime.MinValue)
                        dr["TargetDate"] = updated.TargetDate;
                    else
                        dr["TargetDate"] = DBNull.Value;
                    dr["ParentID"] = updated.ParentID;

                    if (updated.UnavailableDays != 0)
                        dr["UnavailableDays"] = updated.UnavailableDays;
                    else
                        dr["UnavailableDays"] = DBNull.Value;
                }
            }

            // Each notification left in the list matched no stored row. Its own NotificationID is
            // written, and QuoteID is taken from the quote.
            foreach (Notification added in existingNotifications)
            {
                DataRow dr = myDataSet1.Tables[0].NewRow();
                dr["NotificationID"] = added.NotificationID;
                dr["QuoteID"] = oQuote.QuoteID;
                dr["AffectedTask"] = added.AffectedTaskID;
                dr["TriggeringTask"] = added.TriggeringTaskID;
                dr["TaskName"] = added.TaskName;
                dr["Action"] = added.Action;

                if (added.OldDate != DateTime.MinValue)
                    dr["OldDate"] = added.OldDate;
                else
                    dr["OldDate"] = DBNull.Value;

                if (added.TargetDate != DateTime.MinValue)
                    dr["TargetDate"] = added.TargetDate;
                else
                    dr["TargetDate"] = DBNull.Value;
                dr["ParentID"] = added.ParentID;
                dr["UnavailableDays"] = added.UnavailableDays;

                myDataSet1.Tables[0].Rows.Add(dr);
            }
            // The tree must be rebuilt over all the quote's notifications, because flattening
            // took the triggered ones out of their parents before the rows were matched.
            allNotifications.BuildTree();

            // Only added and modified rows exist in the DataTable, because no row is removed or
            // deleted from it. Update therefore issues INSERT and UPDATE statements and no DELETE.
            adapter.Update(myDataSet1, "Notifications");
        }


        /// <summary>
        /// This uses the same reconciliation as notifications, keyed on the pair of task IDs. A
        /// stored row is matched by ParentTaskID and ChildTaskID, and only its SameDayAllowed and
        /// Type are rewritten, so a stored row's task pair never changes. New rows take the
        /// Instance values that the tasks hold at call time.
        /// </summary>
        private void SaveQuoteTaskLinks(QuoteWFInfo oQuote,
                                        SqlConnection pplusConn)
        {
            SqlCommand sqlComand = new SqlCommand(@"SELECT * from QuoteWFTaskLinks WHERE QuoteID = @QuoteID",
                pplusConn);
            sqlComand.CommandType = CommandType.Text;
            sqlComand.CommandTimeout = CommandTimeOut;
            sqlComand.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);
            SqlDataAdapter adapter = new SqlDataAdapter(sqlComand);
            new SqlCommandBuilder(adapter);
            DataSet myDataSet1 = new DataSet();
            adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            adapter.Fill(myDataSet1, "QuoteWFTaskLinks");

            QuoteWFLinkList existingLinks = new QuoteWFLinkList();
            existingLinks.AddRange(oQuote.TaskLinks);

            foreach (DataRow dr in myDataSet1.Tables[0].Rows)
            {
                // GetLink returns null when no link of the quote joins these two task IDs. In that
                // case the stored row is marked Deleted rather than removed.
                QuoteWFLink updated = existingLinks.GetLink((int) dr["ParentTaskID"], (int) dr["ChildTaskID"]);

                if (updated == null)
                    dr["Deleted"] = true;
                else
                {
                    existingLinks.Remove(updated);
                    dr["SameDayAllowed"] = updated.SameDayAllowed;
                    dr["Type"] = updated.Type;
                }
            }

            foreach (QuoteWFLink added in existingLinks)
            {
                DataRow dr = myDataSet1.Tables[0].NewRow();
                dr["QuoteID"] = oQuote.QuoteID;
                dr["ParentTaskID"] = added.ParentTask.Instance;
                dr["ChildTaskID"] = added.ChildTask.Instance;
                dr["SameDayAllowed"] = added.SameDayAllowed;
                dr["Type"] = added.Type;

                myDataSet1.Tables[0].Rows.Add(dr);
            }

            adapter.Update(myDataSet1, "QuoteWFTaskLinks");
        }


        /// <summary>
        /// Steps are replaced in full. The DELETE removes every stored row for the quote, and the
        /// SELECT afterwards serves to give the DataTable the table's columns and key.
        /// </summary>
        private void SaveQuoteSteps(QuoteWFInfo oQuote, SqlConnection pplusConn)
        {
            SqlCommand sqlComand =
                new SqlCommand(@"DELETE FROM QuoteSteps WHERE QuoteID = @QuoteID",
                    pplusConn);

            sqlComand.CommandType = CommandType.Text;
            sqlComand.CommandTimeout = CommandTimeOut;
            sqlComand.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);
            sqlComand.ExecuteNonQuery();

            sqlComand = new SqlCommand(@"SELECT * FROM QuoteSteps WHERE QuoteID = @QuoteID", pplusConn);
            sqlComand.CommandType = CommandType.Text;
            sqlComand.CommandTimeout = CommandTimeOut;
            sqlComand.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);

            SqlDataAdapter adapter = new SqlDataAdapter(sqlComand);
            new SqlCommandBuilder(adapter);
            DataSet myDataSet1 = new DataSet();
            adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            adapter.Fill(myDataSet1, "QuoteSteps");

            // Rows.Clear removes any rows from the DataTable without marking them deleted, so
            // adapter.Update sends no DELETE for them. Every step is then added as a new row and
            // inserted.
            myDataSet1.Tables[0].Rows.Clear();

            DataRow dr;
            foreach (WorkflowStep step in oQuote.Steps)
            {
                dr = myDataSet1.Tables[0].NewRow();
                // The WorkflowStepID column is filled from the step's Order value.
                dr["WorkflowStepID"] = step.Order;
                dr["Name"] = step.Name;
                dr["NumDays"] = step.NumDays;
                dr["QuoteID"] = oQuote.QuoteID;
                myDataSet1.Tables[0].Rows.Add(dr);
            }

            adapter.Update(myDataSet1, "QuoteSteps");
        }


        public override bool DeleteQuoteWFInfo(Guid quoteID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand sqlComand =
                    new SqlCommand(@"Delete from QuoteWFInfos WHERE QuoteID = @QuoteID " +
                                   @"Delete from QuoteWFTasks WHERE QuoteID = @QuoteID " +
                                   @"Delete from QuoteWFTaskLinks WHERE QuoteID = @QuoteID " +
                                   @"Delete from QuoteSteps WHERE QuoteID = @QuoteID " +
                                   @"Delete from Notifications WHERE QuoteID = @QuoteID "
                        , pplusConn))
                {
                    sqlComand.CommandType = CommandType.Text;
                    sqlComand.CommandTimeout = CommandTimeOut;
                    sqlComand.Parameters.AddWithValue("@QuoteID", quoteID);
                    sqlComand.ExecuteNonQuery();
                }

                using (SqlCommand sqlComand2 =
                    new SqlCommand("UpdateQuoteWorkflowStatus", pplusConn))
                {
                    // The stored procedure is called with @WorkflowStatus 0 and the quote's ID. It
                    // runs after the batch delete, on the same connection.
                    sqlComand2.CommandType = CommandType.StoredProcedure;
                    sqlComand2.CommandTimeout = CommandTimeOut;
                    sqlComand2.Parameters.Add("@WorkflowStatus", SqlDbType.Int);
                    sqlComand2.Parameters["@WorkflowStatus"].Value = 0;
                    sqlComand2.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                    sqlComand2.Parameters["@QuoteID"].Value = quoteID;
                    sqlComand2.ExecuteNonQuery();
                }

                //Update the quote change date
                SetLastUpdateTime(quoteID,
                    GetServerTime(),
                    nameof(DeleteQuoteWFInfo));

                // A Canceled history entry with a new ID is saved over the still-open connection
                // as the last step before returning.
                HistoryEntry oHistoryEntry = new HistoryEntry();
                oHistoryEntry.HistoryAction = HistoryAction.Canceled;
                oHistoryEntry.ID = Guid.NewGuid();
                oHistoryEntry.QuoteID = quoteID;
                oHistoryEntry.Note = "Workflow cancelled";
                SaveQuoteHistory(oHistoryEntry, pplusConn, DateTime.MinValue);
                return true;
            }
        }


        /// <summary>
        /// A single query reads every workflow with Completed = '0', together with fields from
        /// Quotes and Clients. After that reader is closed, each workflow's notifications, tasks,
        /// links and steps are loaded over the same connection.
        /// </summary>
        public override QuoteWFInfoList GetAllQuoteWFInfos()
        {
            QuoteWFInfoList wfInfoList = new QuoteWFInfoList();

            using (SqlConnection pplusConn = new SqlConnection())
            {
                #region Default Select List

                string strSelect = "SELECT QuoteWFInfos.*, Quotes.QuoteNumber," +
                                   " Quotes.WorkflowQueueStatus, Quotes.WorkflowQueueLastChangedDate, Quotes.ClientID, Quotes.ConstructionType, Quotes.ConstructionSubType," +
                                   " Clients.ClientName, ";

                // OverdueTaskCount counts the quote's tasks whose Status equals the Overdue enum
                // value, which is written into the SQL as a quoted integer literal. A NULL in
                // Deleted counts as not deleted.
                strSelect = strSelect + "OverdueTaskCount = (SELECT COUNT(1) FROM QuoteWFTasks WHERE QuoteWFTasks.QuoteID = QuoteWFInfos.QuoteID ";
                strSelect = strSelect + "AND QuoteWFTasks.Status = '" + ((int)WorkflowTask.TaskStatus.Overdue).ToString() + "' AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL)), ";

                // NextDueDay is the earliest last-day offset among Overdue or Pending tasks,
                // computed as StartDay + Length + BufferDays - 1. For example, StartDay 5, Length
                // 3 and BufferDays 2 give day 9. The value is NULL when the quote has no such
                // task.
                strSelect = strSelect +
                            "NextDueDay = (SELECT MIN(QuoteWFTasks.StartDay + QuoteWFTasks.Length + QuoteWFTasks.BufferDays - 1) FROM QuoteWFTasks WHERE QuoteWFTasks.QuoteID = QuoteWFInfos.QuoteID ";
                strSelect = strSelect + "AND (QuoteWFTasks.Status = '" + ((int)WorkflowTask.TaskStatus.Overdue).ToString() + "' OR QuoteWFTasks.Status = '" +
                            ((int)WorkflowTask.TaskStatus.Pending).ToString() + "') ";
                strSelect = strSelect + "AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL)) ";

                // The inner joins leave out workflows whose quote or client row is missing. WITH
                // (NOLOCK) reads those two tables without shared locks, so the query can see
                // uncommitted changes.
                strSelect = strSelect + "FROM QuoteWFInfos " +
                            "JOIN Quotes WITH (NOLOCK) ON QuoteWFInfos.QuoteID = Quotes.QuoteID " +
                            "JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID " +
                            "WHERE QuoteWFInfos.Completed = '0' ";

                #endregion


                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                SqlCommand sqlComand = new SqlCommand(strSelect, pplusConn);
                sqlComand.CommandType = CommandType.Text;
                sqlComand.CommandTimeout = CommandTimeOut;

                using (SqlDataReader sqlReader = sqlComand.ExecuteReader())
                    while (sqlReader.Read())
                    {
                        QuoteWFInfo wfInfo = new QuoteWFInfo();

                        // The direct casts throw when a column is NULL. Only the columns checked
                        // against DBNull below tolerate NULL.
                        wfInfo.QuoteID = (Guid) sqlReader["QuoteID"];
                        wfInfo.QuoteNumber = (string) sqlReader["QuoteNumber"];
                        wfInfo.Client = (Guid) sqlReader["ClientID"];
                        wfInfo.ClientName = (string) sqlReader["ClientName"];
                        // UserContext, WorkflowID, StartDate, TotalDays and OriginalUser come from
                        // QuoteWFInfos.* rather than from the joined tables.
                        wfInfo.UserContext = (UserContexts)Convert.ToInt32(sqlReader["UserContext"]);
                        wfInfo.Segment = Convert.ToInt32(sqlReader["ConstructionType"]);
                        wfInfo.OrderType = Convert.ToInt32(sqlReader["ConstructionSubType"]);

                        if (sqlReader["WorkflowQueueStatus"] == DBNull.Value)
                            wfInfo.CurrentStepID = 0;
                        else
                            wfInfo.CurrentStepID =
                                Convert.ToInt32(sqlReader["WorkflowQueueStatus"]);

                        if (sqlReader["WorkflowQueueLastChangedDate"] == DBNull.Value)
                            wfInfo.LastUpdated = DateTime.MinValue;
                        else
                            wfInfo.LastUpdated = (DateTime) sqlReader["WorkflowQueueLastChangedDate"];

                        wfInfo.WorkflowID = (int) sqlReader["WorkflowID"];
                        if (sqlReader["StartDate"] != DBNull.Value)
                            wfInfo.StartDate = (DateTime) sqlReader["StartDate"];

                        wfInfo.TotalDays = (int) sqlReader["TotalDays"];
                        // The alias is OverdueTaskCount, and the reader's lookup matches this name
                        // regardless of case.
                        wfInfo.OverdueTaskCount = (int) sqlReader["OverDueTaskCount"];

                        // NextDueDate is StartDate plus the offset, so day 9 from the example
                        // above gives StartDate plus 9 days. When StartDate was NULL, this adds
                        // the days to whatever StartDate the new QuoteWFInfo already held.
                        if (sqlReader["NextDueDay"] != DBNull.Value)
                            wfInfo.NextDueDate = wfInfo.StartDate.AddDays((int) sqlReader["NextDueDay"]);
                        if (sqlReader["OriginalUser"] == DBNull.Value)
                            wfInfo.OriginalUser = Guid.Empty;
                        else
                            wfInfo.OriginalUser = (Guid) sqlReader["OriginalUser"];

                        wfInfoList.Add(wfInfo);
                    }

                // This loop runs only after the reader is disposed, because the connection allows
                // one open reader at a time unless MARS is enabled.
                foreach (QuoteWFInfo info in wfInfoList)
                {
                    info.Notifications = GetNotificationsForQuote(info.QuoteID, pplusConn);
                    info.Tasks = GetQuoteTasksForQuote(info.QuoteID, pplusConn);
                    info.TaskLinks = GetQuoteTaskLinksForQuote(info.QuoteID, pplusConn);
                    info.Steps = GetStepsForQuote(info.QuoteID, pplusConn);

                    // Each notification is passed the task list just loaded, so Tasks has to be
                    // assigned before this step.
                    foreach (Notification n in info.Notifications)
                        n.UpdateTaskReferences(info.Tasks);

                    info.UpdateLinks();

                    // GroupIDs collects each distinct positive GroupID among the tasks. Tasks with
                    // a GroupID of 0 or less are skipped, and the Contains check keeps duplicates
                    // out.
                    foreach (QuoteTask task in info.Tasks)
                        if (!info.GroupIDs.Contains(task.GroupID) && task.GroupID > 0)
                            info.GroupIDs.Add(task.GroupID);
                }
            }

            return wfInfoList;
        }
    }
}
