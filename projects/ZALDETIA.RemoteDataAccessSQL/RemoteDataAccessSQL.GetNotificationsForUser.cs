/*
 * Reads and writes quote workflow data in a SQL Server database: notifications for a user, a
 * per-quote workflow snapshot, workflow unavailable dates per license, and dealer call-back
 * answers. Each public method opens its own connection from sDataBaseLocation and disposes it when
 * done. The private helpers take an already open connection and close each reader before
 * returning, so the next query can run on that same connection. GetQuoteWFInfo reads the quote's
 * main row first, and only when WorkflowID is positive does it load notifications, tasks, links
 * and steps and tie them together. For non-manufacturers, queries are limited to the clients that
 * GetLicensedClientsForUser returns, bound as numbered parameters.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Collections.Generic;
using System.Web;

using TormeVex;
using ZALDETIA.IDataAccess;
using ZALDETIA.UpdatePKBusinessLogic;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Notifications

        /// <summary>
        /// Returns a tree of notifications on quotes that are not closed. A manufacturer sees every
        /// quote; any other user sees only quotes of their licensed clients. If a non-manufacturer
        /// has no licensed clients, the database is not queried and the empty root list (created
        /// with Guid.Empty) is returned. The rows are read into a dictionary first and linked into
        /// parents and children afterwards, so the order of rows from the server does not matter.
        /// </summary>
        public override NotificationList GetNotificationsForUser(Guid userID, bool manufacturer)
        {
            string cmd;
            NotificationList nlRoot = new NotificationList(Guid.Empty);
            // This stays null for a manufacturer. The check below tests manufacturer before Count,
            // so the short-circuit || means Count is only read for non-manufacturers, whose list
            // has been loaded.
            NameValue.NameGUIDList licencedClients = null;
            if (!manufacturer)
            {
                licencedClients = GetLicensedClientsForUser(userID, manufacturer, LicensedModules.None.ToString());
            }

            // Keyed by NotificationID so the second pass can find any child's parent directly. Add
            // throws if the same NotificationID is read twice.
            Dictionary<Guid, Notification> oNotificationDictionary =
                new Dictionary<Guid, Notification>();

            if (manufacturer || licencedClients.Count > 0)
            {
                using (SqlConnection pplusConn = new SqlConnection())
                {

                    pplusConn.ConnectionString = sDataBaseLocation;
                    pplusConn.Open();

                    // NOLOCK reads Quotes without taking shared locks, so rows not yet committed
                    // by other transactions can appear.
                    cmd = "SELECT Notifications.*, Quotes.QuoteNumber FROM Notifications JOIN Quotes WITH (NOLOCK) ON Notifications.QuoteID = Quotes.QuoteID ";
                    cmd = cmd + "WHERE (Deleted = '0' OR Deleted IS NULL) ";

                    // The Closed enum member is written into the SQL as its integer value in
                    // quotes and compared with Quotes.Status.
                    cmd = cmd + "AND Quotes.Status <> '" + Convert.ToInt32(Quotation.QuoteStatus.Closed).ToString() + "'";

                    List<SqlParameter> clientParams = new List<SqlParameter>();
                    if (!manufacturer)
                    {
                        // Builds one equality test per licensed client, joined by OR. For two
                        // clients this becomes "AND (Quotes.ClientID = @ClientID0 OR
                        // Quotes.ClientID = @ClientID1 )". This block is only reached with at
                        // least one client, so the parentheses are never empty.
                        cmd = cmd + "AND (";
                        foreach (NameValue.NameGUID ngClient in licencedClients)
                        {
                            // The name is numbered by how many parameters already exist (0, 1,
                            // 2…), so each client gets a distinct parameter name.
                            string paramName = "@ClientID" + clientParams.Count.ToString();
                            cmd = cmd + "Quotes.ClientID = " + paramName + " OR ";
                            clientParams.Add(new SqlParameter(paramName, ngClient.ID));
                        }
                        // The last "OR" in the string is always the trailing " OR " added by the
                        // final loop pass. Remove cuts from there to the end and leaves one
                        // trailing space before the closing parenthesis.
                        cmd = cmd.Remove(cmd.LastIndexOf("OR"));
                        cmd = cmd + ")";
                    }

                    using (SqlCommand myCommand = new SqlCommand(cmd, pplusConn))
                    {
                        myCommand.CommandType = CommandType.Text;
                        myCommand.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                        myCommand.Parameters.AddRange(clientParams.ToArray());
                        using (SqlDataReader dr = myCommand.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                Notification notification = new Notification();

                                // These columns are read with direct casts, so they must be
                                // non-null; casting DBNull to Guid, int or string throws. Only
                                // OldDate, TargetDate and UnavailableDays are checked for null.
                                notification.NotificationID = (Guid)dr["NotificationID"];
                                notification.ParentID = (Guid)dr["ParentID"];
                                notification.QuoteID = (Guid)dr["QuoteID"];
                                notification.TriggeringTaskID = (int)dr["TriggeringTask"];
                                notification.AffectedTaskID = (int)dr["AffectedTask"];
                                notification.TaskName = (string)dr["TaskName"];
                                notification.QuoteNumber = (string)dr["QuoteNumber"];
                                notification.Action = (NotificationActions)Convert.ToInt32(dr["Action"]);
                                // A missing date is stored as DateTime.MinValue rather than left
                                // unset, so callers can treat MinValue as "no date".
                                if (dr["OldDate"] != DBNull.Value)
                                {
                                    notification.OldDate = (DateTime)dr["OldDate"];
                                }
                                else
                                {
                                    notification.OldDate = DateTime.MinValue;
                                }
                                if (dr["TargetDate"] != DBNull.Value)
                                {
                                    notification.TargetDate = (DateTime)dr["TargetDate"];
                                }
                                else
                                {
                                    notification.TargetDate = DateTime.MinValue;
                                }
                                // When the column is null, UnavailableDays keeps whatever value
                                // the Notification constructor gives it.
                                if (dr["UnavailableDays"] != DBNull.Value)
                                {
                                    notification.UnavailableDays = (int)dr["UnavailableDays"];
                                }

                                oNotificationDictionary.Add(notification.NotificationID, notification);
                            }
                        }
                    }
                }

                // Second pass: notifications with an empty ParentID become roots, and the rest are
                // appended to their parent's child list, which is created on first use. Deeper
                // levels form because each child is attached to its own parent object. A child
                // whose parent was not read by the query above (for example because the parent is
                // deleted) is left out of the tree.
                foreach (var notification in oNotificationDictionary)
                {
                    if (notification.Value.ParentID == Guid.Empty)
                    {
                        nlRoot.Add(notification.Value);
                    }
                    else
                    {
                        Notification oParent;
                        if (oNotificationDictionary.TryGetValue(notification.Value.ParentID, out oParent))
                        {
                            if (oParent != null)
                            {
                                if (oParent.NotificationList == null)
                                    oParent.NotificationList = new NotificationList();

                                oParent.NotificationList.Add(notification.Value);
                            }
                        }
                    }
                }
                // Only the root level is sorted, using
                // NotificationList.CompareByNotificationsTargetDate; child lists keep the order in
                // which they were filled.
                nlRoot.Sort(NotificationList.CompareByNotificationsTargetDate);
            }
            return nlRoot;
        }

        /// <summary>
        /// Counts only top-level notifications (ParentId equal to Guid.Empty) under the same
        /// deleted, closed-quote and client filters as GetNotificationsForUser. The result
        /// therefore matches the number of roots that method returns. It returns 0 without querying
        /// when a non-manufacturer has no licensed clients.
        /// </summary>
        public override int GetNotificationsCountForUser(Guid userId, bool manufacturer)
        {            
            string cmd;
            NameValue.NameGUIDList oClientList = null;

            if (!manufacturer)
            {
                oClientList = GetLicensedClientsForUser(userId, manufacturer, LicensedModules.None.ToString());
            }

            if (manufacturer || oClientList.Count > 0)
            {
                using (SqlConnection oConnection = new SqlConnection())
                {
                    oConnection.ConnectionString = sDataBaseLocation;
                    oConnection.Open();

                    cmd = "SELECT count(*) FROM Notifications JOIN Quotes WITH (NOLOCK) ON Notifications.QuoteID = Quotes.QuoteID";
                    cmd = cmd + " WHERE (Deleted = '0' OR Deleted IS NULL)";
                    cmd = cmd + " AND Quotes.Status <> '" + Convert.ToInt32(Quotation.QuoteStatus.Closed).ToString() + "'";
                    // Guid.Empty is formatted in its default hyphenated form inside quotes, and
                    // SQL Server converts it for the comparison with ParentId.
                    cmd = cmd + " And Notifications.ParentId = '" + Guid.Empty + "'";

                    List<SqlParameter> clientParams = new List<SqlParameter>();
                    if (!manufacturer)
                    {
                        // The client clause is built and trimmed in the same way as in
                        // GetNotificationsForUser, using the same parameter naming.
                        cmd = cmd + "AND (";
                        foreach (NameValue.NameGUID ngClient in oClientList)
                        {
                            string paramName = "@ClientID" + clientParams.Count.ToString();
                            cmd = cmd + "Quotes.ClientID = " + paramName + " OR ";
                            clientParams.Add(new SqlParameter(paramName, ngClient.ID));
                        }
                        cmd = cmd.Remove(cmd.LastIndexOf("OR"));
                        cmd = cmd + ")";
                    }

                    using (SqlCommand oCommand = new SqlCommand(cmd, oConnection))
                    {
                        oCommand.CommandType = CommandType.Text;
                        oCommand.CommandTimeout = CommandTimeOut;
                        oCommand.Parameters.AddRange(clientParams.ToArray());

                        using (SqlDataReader oDataReader = oCommand.ExecuteReader())
                        {
                            if (oDataReader.Read())
                            {
                                // count(*) always yields one row. Returning here still disposes
                                // the reader, the command and the connection through the enclosing
                                // using blocks.
                                return Convert.ToInt32(oDataReader[0]);
                            }
                        }
                    }
                }
            }

            return 0;
        }

        #endregion

        #region Workflow

        /// <summary>
        /// Works on a connection the caller has opened and still owns. If no QuoteWFInfos row
        /// matches, or the quote has no matching Clients row (both JOINs are inner), only the
        /// constructor's values remain. In that case the sub-lists are loaded only if WorkflowID is
        /// still positive.
        /// </summary>
        private QuoteWFInfo GetQuoteWFInfo(Guid quoteID, SqlConnection pplusConn)
        {
            string cmd;
            SqlDataReader dr;
            QuoteWFInfo wfi = new QuoteWFInfo();

            #region Main Workflow Query
            cmd = "SELECT QuoteWFInfos.*, Quotes.QuoteNumber, Quotes.WorkflowQueueStatus, Quotes.WorkflowQueueLastChangedDate, Quotes.ClientID, Quotes.ConstructionType, Quotes.ConstructionSubType, Clients.ClientName, ";

            // OverdueTaskCount counts this quote's non-deleted tasks whose status is Overdue.
            cmd = cmd + "OverdueTaskCount = (SELECT COUNT(1) FROM QuoteWFTasks WHERE QuoteWFTasks.QuoteID = QuoteWFInfos.QuoteID ";
            cmd = cmd + "AND QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.Overdue).ToString() + "' AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL)), ";

            // NextDueDay is the smallest last-day offset among overdue or in-progress, non-deleted
            // tasks. For example, StartDay 3, Length 2 and BufferDays 1 give 3 + 2 + 1 - 1 = 5.
            // The value is NULL when no task qualifies.
            cmd = cmd + "NextDueDay = (SELECT MIN(QuoteWFTasks.StartDay + QuoteWFTasks.Length + QuoteWFTasks.BufferDays - 1) FROM QuoteWFTasks WHERE QuoteWFTasks.QuoteID = QuoteWFInfos.QuoteID ";
            cmd = cmd + "AND (QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.Overdue).ToString() + "' OR QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.InProgress).ToString() + "') ";
            cmd = cmd + "AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL)) ";

            cmd = cmd + "FROM QuoteWFInfos ";

            //needed for status, last updated, quote number
            cmd = cmd + "JOIN Quotes WITH (NOLOCK) ON QuoteWFInfos.QuoteID = Quotes.QuoteID ";
            cmd = cmd + "JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";

            cmd = cmd + "WHERE QuoteWFInfos.QuoteID = @QuoteID ";

            // The reader is closed explicitly before the helper queries below run on the same
            // connection. Without MARS, a connection can have only one open reader at a time.
            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            SqlParameter param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            param.Value = quoteID;
            myCommand.Parameters.Add(param);

            myCommand.CommandType = CommandType.Text;
            myCommand.CommandTimeout = CommandTimeOut;
            dr = myCommand.ExecuteReader();

            if (dr.Read())
            {
                //Main Workflow Info
                wfi.QuoteID = quoteID;
                wfi.QuoteNumber = (string)dr["QuoteNumber"];
                wfi.Client = (Guid)dr["ClientID"];
                // A null ClientName becomes an empty string, and a null UserContext becomes the
                // enum's default value.
                wfi.ClientName = dr.IsDBNull(dr.GetOrdinal("ClientName")) ? string.Empty : (string)dr["ClientName"];
                if (!dr.IsDBNull(dr.GetOrdinal("UserContext")))
                {
                    wfi.UserContext = (UserContexts)Convert.ToInt32(dr["UserContext"]);
                }
                else
                {
                    wfi.UserContext = default(UserContexts);
                }
                // Segment and OrderType come from the quote's ConstructionType and
                // ConstructionSubType columns, and become 0 when those are null.
                wfi.Segment = dr.IsDBNull(dr.GetOrdinal("ConstructionType")) ? 0 : Convert.ToInt32(dr["ConstructionType"]);
                wfi.OrderType = dr.IsDBNull(dr.GetOrdinal("ConstructionSubType")) ? 0 : Convert.ToInt32(dr["ConstructionSubType"]);

                // CurrentStepID is taken from the quote's WorkflowQueueStatus, with 0 meaning no
                // status.
                if (dr["WorkflowQueueStatus"] == DBNull.Value)
                {
                    wfi.CurrentStepID = 0;
                }
                else
                {
                    wfi.CurrentStepID = Convert.ToInt32(dr["WorkflowQueueStatus"]);
                }
                if (dr["WorkflowQueueLastChangedDate"] == DBNull.Value)
                {
                    wfi.LastUpdated = DateTime.MinValue;
                }
                else
                {
                    wfi.LastUpdated = (DateTime)dr["WorkflowQueueLastChangedDate"];
                }
                // WorkflowID, TotalDays and the overdue count are cast directly, so they must not
                // be null. The name "OverDueTaskCount" differs in case from the alias in the
                // query; the reader's name lookup falls back to a case-insensitive match.
                wfi.WorkflowID = (int)dr["WorkflowID"];
                // When StartDate is null, wfi.StartDate keeps its prior value, and that value is
                // still the base for NextDueDate below.
                if (dr["StartDate"] != DBNull.Value)
                {
                    wfi.StartDate = (DateTime)dr["StartDate"];
                }
                wfi.TotalDays = (int)dr["TotalDays"];
                wfi.OverdueTaskCount = (int)dr["OverDueTaskCount"];

                if (dr["NextDueDay"] != DBNull.Value)
                {
                    // NextDueDate is StartDate plus the day offset computed in SQL. With the
                    // earlier example of 5, it falls five days after StartDate.
                    wfi.NextDueDate = wfi.StartDate.AddDays((int)dr["NextDueDay"]);
                }

                if (dr["OriginalUser"] == DBNull.Value)
                {
                    wfi.OriginalUser = Guid.Empty;
                }
                else
                {
                    wfi.OriginalUser = (Guid)dr["OriginalUser"];
                }

                if (dr["Completed"] != DBNull.Value)
                {
                    wfi.WorkflowCompleted = (bool)dr["Completed"];
                }
            }
            dr.Close();
            #endregion

            // The order matters. UpdateTaskReferences needs the tasks already loaded, so it runs
            // after GetQuoteTasksForQuote. UpdateLinks runs once both tasks and links are present.
            if (wfi.WorkflowID > 0)
            {
                wfi.Notifications = GetNotificationsForQuote(wfi.QuoteID, pplusConn);
                wfi.Tasks = GetQuoteTasksForQuote(wfi.QuoteID, pplusConn);
                wfi.TaskLinks = GetQuoteTaskLinksForQuote(wfi.QuoteID, pplusConn);
                wfi.Steps = GetStepsForQuote(wfi.QuoteID, pplusConn);

                foreach (Notification n in wfi.Notifications)
                {
                    n.UpdateTaskReferences(wfi.Tasks);
                }

                wfi.UpdateLinks();

                //Create the group list
                foreach (QuoteTask qt in wfi.Tasks)
                {
                    // GroupIDs gathers each distinct positive GroupID in task order; a GroupID of
                    // 0 or less is skipped.
                    if (!wfi.GroupIDs.Contains(qt.GroupID) && qt.GroupID > 0)
                    {
                        wfi.GroupIDs.Add(qt.GroupID);
                    }
                }
            }

            return wfi;
        }

        /// <summary>
        /// Opens a connection only for this call, delegates to the overload that takes a
        /// connection, and disposes the connection before returning.
        /// </summary>
        public override QuoteWFInfo GetQuoteWFInfo(Guid quoteID)
        {
            QuoteWFInfo retValue = null;

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                retValue = GetQuoteWFInfo(quoteID, pplusConn);
            }

            return retValue;
        }

        /// <summary>
        /// Loads the quote's non-deleted workflow tasks, combining each QuoteWFTasks row with its
        /// Tasks row and the quote number. Where both tables have a column of the same name, the
        /// name lookup returns the first such column, which comes from QuoteWFTasks.* because that
        /// table is listed first.
        /// </summary>
        private QuoteTaskList GetQuoteTasksForQuote(Guid quoteID, SqlConnection pplusConn)
        {
            string cmd;
            SqlDataReader dr;
            QuoteTaskList tasks = new QuoteTaskList();

            cmd = "SELECT QuoteWFTasks.*, Tasks.*, Quotes.QuoteNumber from QuoteWFTasks JOIN Quotes WITH (NOLOCK) ON QuoteWFTasks.QuoteID = Quotes.QuoteID ";
            cmd = cmd + "JOIN Tasks WITH (NOLOCK) ON QuoteWFTasks.TaskID = Tasks.TaskID ";
            cmd = cmd + "WHERE QuoteWFTasks.QuoteID = @QuoteID ";
            cmd = cmd + "AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL) ";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandTimeout = CommandTimeOut;
            myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
            dr = myCommand.ExecuteReader();

            while (dr.Read())
            {
                QuoteTask t = new QuoteTask();
                // Instance is the row's ID column, while TaskID is the key shared with the Tasks
                // table.
                t.Instance = (int)dr["ID"];
                // Task Properties
                t.TaskID = (int)dr["TaskID"];
                t.Name = (string)dr["Name"];
                t.Type = (TaskTypes)Convert.ToInt32(dr["Type"]);

                // A null Description or Message becomes an empty string, so callers never receive
                // null for these two fields.
                if (dr["Description"] == DBNull.Value)
                {
                    t.Description = "";
                }
                else
                {
                    t.Description = (string)dr["Description"];
                }

                if (dr["Message"] == DBNull.Value)
                {
                    t.Message = "";
                }
                else
                {
                    t.Message = (string)dr["Message"];
                }

                t.QuoteID = (Guid)dr["QuoteID"];

                //WorkflowTask Properties
                t.GroupID = (int)dr["WorkflowGroupID"];
                t.Step = (int)dr["WorkflowStep"];
                t.StartDay = (int)dr["StartDay"];
                t.Length = (int)dr["Length"];
                t.BufferDays = (int)dr["BufferDays"];
                t.Row = (int)dr["Row"];

                // A missing StartDate or CompletedDate is stored as DateTime.MinValue.
                if (dr["StartDate"] != DBNull.Value)
                {
                    t.StartDate = (DateTime)dr["StartDate"];
                }
                else
                {
                    t.StartDate = DateTime.MinValue;
                }

                if (dr["CompletedDate"] != DBNull.Value)
                {
                    t.CompletedDate = (DateTime)dr["CompletedDate"];
                }
                else
                {
                    t.CompletedDate = DateTime.MinValue;
                }

                // Notes, Required, Status, PercentComplete, IsAdHoc, Priority and UnavailableDays
                // are cast directly and must be non-null. IsSilentProcess defaults to false, and
                // EmailGroup keeps its prior value when its column is null.
                t.Notes = (string)dr["Notes"];
                t.Required = (bool)dr["Required"];

                //QuoteTask Properties
                t.Status = (QuoteTaskStatuses)Convert.ToInt32(dr["Status"]);
                t.PercentComplete = (int)dr["PercentComplete"];
                t.IsAdHoc = (bool)dr["IsAdHoc"];
                t.IsSilentProcess = dr["IsSilentProcess"] != DBNull.Value ? (bool)dr["IsSilentProcess"] : false;
                t.Priority = (QuoteTaskPriorities)Convert.ToInt32(dr["Priority"]);
                t.QuoteNumber = (string)dr["QuoteNumber"];
                t.UnavailableDays = (int)dr["UnavailableDays"];
                // A null LineItemID becomes Guid.Empty.
                if (dr["LineItemID"] == DBNull.Value)
                {
                    t.LineItemID = System.Guid.Empty;
                }
                else
                {
                    t.LineItemID = (Guid)dr["LineItemID"];
                }

                if (dr["EmailGroup"] != DBNull.Value)
                {
                    t.EmailGroup = (bool)dr["EmailGroup"];
                }

                tasks.Add(t);
            }

            dr.Close();

            return tasks;
        }

        /// <summary>
        /// Unlike the per-user query, this one has no quote-status filter, so notifications are
        /// returned even when the quote is closed. Rows are added to a flat list first, and
        /// BuildTree arranges them once every row is present.
        /// </summary>
        private NotificationList GetNotificationsForQuote(Guid quoteID, SqlConnection pplusConn)
        {
            string cmd;
            SqlDataReader dr;
            NotificationList nlRoot = new NotificationList(Guid.Empty);

            cmd = "SELECT Notifications.*, Quotes.QuoteNumber FROM Notifications JOIN Quotes WITH (NOLOCK) ON Notifications.QuoteID = Quotes.QuoteID ";
            cmd = cmd + "WHERE Notifications.QuoteID = @QuoteID ";
            cmd = cmd + "AND (Deleted = '0' OR Deleted IS NULL) ";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandTimeout = CommandTimeOut;
            myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
            dr = myCommand.ExecuteReader();


            while (dr.Read())
            {
                Notification n = new Notification();
                n.NotificationID = (Guid)dr["NotificationID"];
                // ParentID is cast directly, so root notifications must store an empty Guid rather
                // than NULL.
                n.ParentID = (Guid)dr["ParentID"];
                n.QuoteID = (Guid)dr["QuoteID"];
                n.TriggeringTaskID = (int)dr["TriggeringTask"];
                n.AffectedTaskID = (int)dr["AffectedTask"];
                n.TaskName = (string)dr["TaskName"];
                n.QuoteNumber = (string)dr["QuoteNumber"];
                n.Action = (NotificationActions)Convert.ToInt32(dr["Action"]);
                if (dr["OldDate"] != DBNull.Value)
                {
                    n.OldDate = (DateTime)dr["OldDate"];
                }
                else
                {
                    n.OldDate = DateTime.MinValue;
                }
                if (dr["TargetDate"] != DBNull.Value)
                {
                    n.TargetDate = (DateTime)dr["TargetDate"];
                }
                else
                {
                    n.TargetDate = DateTime.MinValue;
                }
                if (dr["UnavailableDays"] != DBNull.Value)
                {
                    n.UnavailableDays = (int)dr["UnavailableDays"];
                }

                nlRoot.Add(n);
            }

            dr.Close();

            // BuildTree runs after the reader has closed and every notification has been added, so
            // it can always find a parent that was loaded in the same query.
            nlRoot.BuildTree();

            return nlRoot;
        }

        /// <summary>
        /// Loads the quote's non-deleted links between task instances, each holding a parent task
        /// ID, a child task ID and a link type.
        /// </summary>
        private QuoteWFLinkList GetQuoteTaskLinksForQuote(Guid quoteID, SqlConnection pplusConn)
        {
            string cmd;
            SqlDataReader dr;
            QuoteWFLinkList wftlist = new QuoteWFLinkList();

            cmd = "SELECT * from QuoteWFTaskLinks ";
            cmd = cmd + "WHERE QuoteID = @QuoteID ";
            cmd = cmd + "AND (Deleted = '0' OR Deleted IS NULL) ";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandTimeout = CommandTimeOut;
            myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
            dr = myCommand.ExecuteReader();

            while (dr.Read())
            {
                QuoteWFLink wfl = new QuoteWFLink();
                wfl.ParentID = (int)dr["ParentTaskID"];
                wfl.ChildID = (int)dr["ChildTaskID"];
                wfl.Type = (WorkflowLinkTypes)Convert.ToInt32(dr["Type"]);
                if (dr["SameDayAllowed"] != DBNull.Value)
                {
                    // Convert.ToBoolean accepts a bit or a numeric value here, and a NULL is
                    // treated as false.
                    wfl.SameDayAllowed = Convert.ToBoolean(dr["SameDayAllowed"]);
                }
                else
                {
                    wfl.SameDayAllowed = false;
                }


                wftlist.Add(wfl);
            }

            dr.Close();

            return wftlist;
        }

        /// <summary>
        /// Returns the quote's steps in WorkflowStepID order, setting each step's StartDay to the
        /// sum of the NumDays of the steps before it. For NumDays 3, 5 and 2, the StartDays are 0,
        /// 3 and 8. The ORDER BY is what makes this running sum meaningful.
        /// </summary>
        private WorkflowStepList GetStepsForQuote(Guid quoteID, SqlConnection pplusConn)
        {
            string cmd;
            SqlDataReader dr;
            WorkflowStepList WFStepList = new WorkflowStepList();

            cmd = "SELECT * from QuoteSteps ";
            cmd = cmd + "WHERE QuoteID = @QuoteID ";
            cmd = cmd + "ORDER BY WorkflowStepID";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandTimeout = CommandTimeOut;
            myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
            dr = myCommand.ExecuteReader();

            int nextStep = 0;
            while (dr.Read())
            {
                WorkflowStep wfStep = new WorkflowStep();
                wfStep.Order = (int)dr["WorkflowStepID"];
                wfStep.Name = (string)dr["Name"];
                wfStep.NumDays = (int)dr["NumDays"];

                WFStepList.Add(wfStep);

                wfStep.StartDay = nextStep;
                nextStep += wfStep.NumDays;
            }

            dr.Close();

            return WFStepList;
        }

        /// <summary>
        /// Replaces the whole set of unavailable dates for one license: it deletes the existing
        /// rows, then inserts one row per date. licenseID 0 targets rows whose LicenseID is NULL,
        /// because "= NULL" matches nothing in SQL. An empty list leaves the license with no dates.
        /// The method returns true whenever it completes; errors surface as exceptions.
        /// </summary>
        public override bool SaveWorkflowUnavailableDates(System.Collections.Generic.List<DateTime> alDates, int licenseID)
        {
            string cmd;

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                cmd = "DELETE FROM WorkflowUnavailableDates WHERE LicenseID ";
                if (licenseID == 0)
                {
                    cmd = cmd + "IS NULL";
                }
                else
                {
                    cmd = cmd + "= @LicenseID";
                }
                using (SqlCommand myCommand = new SqlCommand(cmd, pplusConn))
                {
                    myCommand.CommandType = CommandType.Text;
                    myCommand.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    if (licenseID != 0)
                    {
                        myCommand.Parameters.AddWithValue("@LicenseID", licenseID);
                    }
                    myCommand.ExecuteNonQuery();
                }

                // "WHERE 1 = 0" returns no rows but gives the table's schema. AddWithKey also
                // loads key information, from which the command builder derives the INSERT
                // statement that Update uses.
                cmd = "SELECT * FROM WorkflowUnavailableDates ";
                cmd = cmd + "WHERE 1 = 0";
                using (SqlCommand myCommand1 = new SqlCommand(cmd, pplusConn))
                {
                    myCommand1.CommandType = CommandType.Text;
                    myCommand1.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    SqlDataAdapter dAdapter = new SqlDataAdapter(myCommand1);
                    using (SqlCommandBuilder cb = new SqlCommandBuilder(dAdapter))
                    {
                        DataSet ds = new DataSet();
                        dAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        dAdapter.Fill(ds, "WorkflowUnavailableDates");

                        // Each date becomes one added row, and LicenseID is written as NULL for
                        // license 0 so the rows match the filter used by the delete and by
                        // GetWorkflowUnavailableDates.
                        foreach (DateTime d in alDates)
                        {
                            DataRow newDataRow = ds.Tables[0].NewRow();

                            newDataRow["DateOut"] = d;
                            if (licenseID == 0)
                            {
                                newDataRow["LicenseID"] = DBNull.Value;
                            }
                            else
                            {
                                newDataRow["LicenseID"] = licenseID;
                            }
                            ds.Tables[0].Rows.Add(newDataRow);
                        }

                        // Update sends one INSERT for each added row, using the command generated
                        // by the SqlCommandBuilder.
                        dAdapter.Update(ds, "WorkflowUnavailableDates");

                        // Runs on the same open connection, only after all the inserts have
                        // succeeded.
                        UpdateUsersLastServerUpdate(pplusConn);
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Returns the unavailable dates stored for one license, with licenseID 0 selecting the
        /// rows whose LicenseID is NULL. The query has no ORDER BY, so the order of the dates is
        /// not guaranteed.
        /// </summary>
        public override List<DateTime> GetWorkflowUnavailableDates(int licenseID)
        {
            string cmd;
            List<DateTime> alRetList = new List<DateTime>();

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                cmd = "SELECT * from WorkflowUnavailableDates ";
                cmd = cmd + "WHERE LicenseID ";
                if (licenseID == 0)
                {
                    cmd = cmd + "IS NULL";
                }
                else
                {
                    cmd = cmd + "= @LicenseID";
                }
                using (SqlCommand myCommand = new SqlCommand(cmd, pplusConn))
                {
                    myCommand.CommandType = CommandType.Text;
                    myCommand.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    if (licenseID != 0)
                    {
                        myCommand.Parameters.AddWithValue("@LicenseID", licenseID);
                    }

                    using (SqlDataReader dr = myCommand.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            DateTime d = (DateTime)dr["DateOut"];
                            alRetList.Add(d);
                        }
                    }
                }
            }

            return alRetList;
        }
        #endregion

        #region Dealer Call Back

        /// <summary>
        /// Returns true when the dealer should be asked the call-back question. With no vendor
        /// record, it inserts one with call-back not allowed and the date set to now, then returns
        /// true; later calls then wait the full frequency. With a record, it asks only when
        /// call-back is not allowed and more than DealerCallBackQuestionFrequency days have passed
        /// since the stored date. For example, with a frequency of 7, a date 10 days ago gives true
        /// and a date 5 days ago gives false. Once call-back is allowed, it never asks again.
        /// </summary>
        public override bool DealerCallBackNeedsQuestion(int DealerVendorID, int DealerCallBackQuestionFrequency)
        {
            bool bRetValue = false;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                DealerCallBackAnswer oDCBA = new DealerCallBackAnswer();
                if (DealerCallBackHasVendorRecord(DealerVendorID, pplusConn, ref oDCBA))
                {
                    if (!oDCBA.AllowFENMEROCallBack 
                        && DateTime.Compare(DateTime.Now, oDCBA.AllowFENMEROCallBackLastDate.AddDays(DealerCallBackQuestionFrequency)) > 0)
                    {
                        bRetValue = true;
                    }
                }
                else
                {
                    oDCBA.DealerVendorID = DealerVendorID;
                    oDCBA.AllowFENMEROCallBack = false;
                    oDCBA.AllowFENMEROCallBackLastDate = DateTime.Now;
                    DealerCallBackInsertVendorRecord(oDCBA, pplusConn);
                    bRetValue = true;
                }
            }
            return bRetValue;
        }

        /// <summary>
        /// Runs a stored procedure and copies columns 0 to 4, by position, into the caller's object
        /// through the ref parameter. It returns true if at least one row came back; with several
        /// rows, the last one wins. GetBoolean and GetDateTime throw if columns 1 or 2 are null.
        /// </summary>
        private bool DealerCallBackHasVendorRecord(int DealerVendorID, SqlConnection pplusConn, ref DealerCallBackAnswer oData)
        {
            bool bRetValue = false;
            string cmd = "DealerCallBackAnswersHasVendorRecord";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.Parameters.AddWithValue("@VendorID", DealerVendorID);
            myCommand.CommandType = CommandType.StoredProcedure;

            SqlDataReader dr = myCommand.ExecuteReader();
            while (dr.Read())
            {
                oData.DealerVendorID = Convert.ToInt32(dr.GetValue(0));
                oData.AllowFENMEROCallBack = dr.GetBoolean(1);
                oData.AllowFENMEROCallBackLastDate = dr.GetDateTime(2);
                oData.NumYesClicks = Convert.ToInt32(dr.GetValue(3));
                oData.NumNoClicks = Convert.ToInt32(dr.GetValue(4));

                bRetValue = true;
            }

            dr.Close();

            return bRetValue;
        }

        /// <summary>
        /// Inserts a vendor record through a stored procedure, passing the same five parameters
        /// that the update procedure takes.
        /// </summary>
        private void DealerCallBackInsertVendorRecord(DealerCallBackAnswer oDCBA, SqlConnection pplusConn)
        {
            string cmd = "DealerCallBackAnswersInsertVendorRecord";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.Parameters.AddWithValue("@VendorID", oDCBA.DealerVendorID);
            myCommand.Parameters.AddWithValue("@AllowCallBack", oDCBA.AllowFENMEROCallBack);
            myCommand.Parameters.AddWithValue("@Date", oDCBA.AllowFENMEROCallBackLastDate);
            myCommand.Parameters.AddWithValue("@NumYes", oDCBA.NumYesClicks);
            myCommand.Parameters.AddWithValue("@NumNo", oDCBA.NumNoClicks);

            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Writes all five values back for the vendor through a stored procedure; the counters are
        /// sent exactly as they are, with no increment done here.
        /// </summary>
        private void DealerCallBackUpdateVendorRecord(DealerCallBackAnswer oDCBA, SqlConnection pplusConn)
        {
            string cmd = "DealerCallBackAnswersUpdateVendorRecord";

            SqlCommand myCommand = new SqlCommand(cmd, pplusConn);
            myCommand.Parameters.AddWithValue("@VendorID", oDCBA.DealerVendorID);
            myCommand.Parameters.AddWithValue("@AllowCallBack", oDCBA.AllowFENMEROCallBack);
            myCommand.Parameters.AddWithValue("@Date", oDCBA.AllowFENMEROCallBackLastDate);
            myCommand.Parameters.AddWithValue("@NumYes", oDCBA.NumYesClicks);
            myCommand.Parameters.AddWithValue("@NumNo", oDCBA.NumNoClicks);

            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Stores the dealer's latest answer with the current time and adds one to the yes or no
        /// counter. A new record starts the chosen counter at 1. Because the date is reset to now,
        /// a "no" answer makes DealerCallBackNeedsQuestion wait the full frequency before asking
        /// again, and a "yes" stops further questions.
        /// </summary>
        public override void DealerCallBackSaveResponse(int DealerVendorID, bool Response)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                DealerCallBackAnswer data = new DealerCallBackAnswer();
                if (DealerCallBackHasVendorRecord(DealerVendorID, pplusConn, ref data))
                {
                    data.AllowFENMEROCallBack = Response;
                    data.AllowFENMEROCallBackLastDate = DateTime.Now;
                    if (Response)
                    {
                        data.NumYesClicks++;
                    }
                    else
                    {
                        data.NumNoClicks++;
                    }
                    DealerCallBackUpdateVendorRecord(data, pplusConn);
                }
                else
                {
                    data.DealerVendorID = DealerVendorID;
                    data.AllowFENMEROCallBack = Response;
                    data.AllowFENMEROCallBackLastDate = DateTime.Now;
                    if (Response)
                    {
                        data.NumYesClicks = 1;
                    }
                    else
                    {
                        data.NumNoClicks = 1;
                    }
                    DealerCallBackInsertVendorRecord(data, pplusConn);
                }
            }
        }

        #endregion
    }
}
