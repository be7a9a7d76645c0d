/*
 * Static SQL Server data-access helpers: each method builds a command, either inline SQL or a
 * stored procedure, binds its inputs and maps the rows it reads into strings, GUIDs, counts or
 * result collections. Most methods open and dispose their own connection from a connection string.
 * SetLastUpdateCheck, GetDefaultClientForUser, GetClientFromQuote and ObtainClient instead run on
 * a connection the caller has already opened and still owns. ObtainClient chains
 * GetClientFromQuote with a fallback to GetDefaultClientForUser, and GetQuoteTasksForUser
 * assembles a filtered workflow-task query, maps every row, sorts and then cuts one page.
 * SearchForServiceCharges and GetQuoteReleaseInformation pass their open readers to the two Fill
 * methods, which turn the rows into result objects.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;

using TormeVex;
using TormeVex.NameValue;

using PrineDex;
using Quotation = TormeVex.Quotation;

namespace GarbeLia
{
    public partial class CustomRemoteDataAccess
    {
        #region Static Methods
        #region LINQ Static Methods
        /// <summary>
        /// Returns the IntegrationID of every grouping linked to the client through
        /// ClientsToClientGroupings, in reader order. An unknown client yields an empty list, and a
        /// NULL IntegrationID becomes an empty string because DBNull.ToString() returns "".
        /// </summary>
        public static List<string> GetClientGroupings(Guid clientID, string sSQLServerConnectionString)
        {
            List<string> returnList = new List<string>();
            string query = @"SELECT CG.IntegrationID FROM ClientsToClientGroupings C2C
                                INNER JOIN ClientGroupings CG on C2C.ClientGroupingID = CG.ClientGroupingID
                                WHERE C2C.ClientID = @clientID";

            using (SqlConnection openSQLConnection = new SqlConnection(sSQLServerConnectionString))
            {
                openSQLConnection.Open();
                using (SqlCommand cmdGetData = new SqlCommand(query, openSQLConnection))
                {
                    cmdGetData.Parameters.AddWithValue("@clientID", clientID);
                    using (SqlDataReader reader = cmdGetData.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            returnList.Add(reader["IntegrationID"].ToString());
                        }
                    }
                }
            }

            return returnList;
        }

        public static void SetLastUpdateCheck(Guid userId, string clientIntegrationId, SqlConnection openSQLConnection)
        {
            string query = @"UPDATE CNR.LastUpdateCheck
                                SET LastUpdateCheck = GetDate()
                                WHERE UserID = @UserId
	                                AND ClientIntegrationId = @ClientIntegrationId

                                IF @@RowCount = 0
	                                INSERT INTO CNR.LastUpdateCheck (UserID, ClientIntegrationID, LastUpdateCheck)
	                                VALUES (@UserId, @ClientIntegrationId, GetDate())";

            using (SqlCommand command = new SqlCommand(query, openSQLConnection))
            {
                command.Parameters.AddWithValue("@UserId", userId);
                command.Parameters.AddWithValue("@ClientIntegrationId", clientIntegrationId);
                // The batch produces no result set, so the value ExecuteScalar returns is not
                // used.
                command.ExecuteScalar();
            }
        }

        /// <summary>
        /// Returns Users.ClientDefaultID for the user, or Guid.Empty when no user row matches or
        /// the column is NULL. The connection is supplied by the caller, must be open and is not
        /// closed here.
        /// </summary>
        public static Guid GetDefaultClientForUser(Guid UserID, SqlConnection FENMEROConnection, int TimeOutSeconds)
        {
            Guid retVal = Guid.Empty;

            // Get the default client out of the database
            string sql = "SELECT ClientDefaultID FROM Users WHERE userid = @User_ID ";

            using (SqlCommand cmd = new SqlCommand(sql, FENMEROConnection))
            {
                cmd.Parameters.AddWithValue("@User_ID", UserID);

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Only the first row is read. The DBNull test must come before the cast,
                    // because unboxing DBNull to Guid throws.
                    if (reader.Read() && reader["ClientDefaultID"] != DBNull.Value)
                    {
                        retVal = (Guid)reader["ClientDefaultID"];
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Without a quote, the client is simply the user's default client.
        /// </summary>
        public static Guid ObtainClient(Guid UserID, SqlConnection FENMEROConnection, int TimeoutSeconds)
        {
            return GetDefaultClientForUser(UserID, FENMEROConnection, TimeoutSeconds);
        }

        /// <summary>
        /// A quote's own client takes priority over the user's default. For example, a Guid.Empty
        /// QuoteID makes GetClientFromQuote return Guid.Empty without querying, so the user's
        /// default is returned; a quote row with a NULL ClientID falls back the same way.
        /// </summary>
        public static Guid ObtainClient(Guid UserID, Guid QuoteID, SqlConnection FENMEROConnection, int TimeoutSeconds)
        {
            Guid objClientID = GetClientFromQuote(QuoteID, FENMEROConnection, TimeoutSeconds);
            if (objClientID == Guid.Empty)
            {
                objClientID = GetDefaultClientForUser(UserID, FENMEROConnection, TimeoutSeconds);
            }
            return objClientID;
        }

        /// <summary>
        /// Returns Quotes.ClientID for the quote, or Guid.Empty when the ID is empty, no row
        /// matches or the column is NULL; it runs on the caller's open connection.
        /// </summary>
        public static Guid GetClientFromQuote(Guid QuoteID, SqlConnection FENMEROConnection, int TimeOutSeconds)
        {
            Guid retVal = Guid.Empty;

            // An empty QuoteID short-circuits, so no round trip is made for it.
            if (QuoteID != Guid.Empty)
            {
                // Get the client of the quote out of the database
                string sql = "SELECT ClientID FROM Quotes WHERE QuoteID = @Quote_ID ";

                using (SqlCommand cmd = new SqlCommand(sql, FENMEROConnection))
                {
                    cmd.Parameters.AddWithValue("@Quote_ID", QuoteID);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read() && reader["ClientID"] != DBNull.Value)
                        {
                            retVal = (Guid)reader["ClientID"];
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Method to retrieve a single page (based on StartIndex and PageLength) of workflow tasks for a given user.
        /// </summary>
        public static CALRILINQuoteTaskList GetQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, bool showInactive, bool showFinished, int startIndex, int pageLength, string sortOption, NameGUIDList alClients, List<string> customFields, string connectionString)
        {
            // Builds one SQL statement from the filters, reads every matching task, then sorts and
            // slices the list in memory. The result is therefore the requested page, while
            // TotalTaskCount carries the size of the whole match set.
            string query;
            CALRILINQuoteTaskList returnList = new CALRILINQuoteTaskList();
            QuoteTaskSortOptions objISortOptions;
            string orderBy = string.Empty;
            // backendSort true means sortOption parsed as a QuoteTaskSortOptions value and the
            // list is sorted in memory after reading. False means the database sorts through an
            // ORDER BY clause.
            bool backendSort = true;

            // Backend sorting
            if (!Enum.TryParse(sortOption, out objISortOptions))
            {
                // The name is bracket-quoted and any "]" is doubled so it stays inside the
                // identifier. For example, "Ab]c" becomes " ORDER BY Quotes.[Ab]]c]".
                orderBy = string.Format(" ORDER BY Quotes.[{0}]", (sortOption ?? string.Empty).Replace("]", "]]"));
                // ShippingBranchID is sorted by the joined branch name, which is also the value
                // later placed in the ShippingBranchID custom field.
                if (sortOption == "ShippingBranchID")
                {
                    orderBy = " ORDER BY ShippingBranch.Name";
                }
                backendSort = false;
            }

            // Get any custom qualified names
            List<string> customQualifiedFieldNames = new List<string>();
            // Each custom field is qualified with Quotes and bracket-quoted, so every entry must
            // name a Quotes column. The reader later looks each value up by the bare name, because
            // the selected column keeps its own name.
            foreach (string fieldName in customFields)
            {
                customQualifiedFieldNames.Add(String.Format("Quotes.[{0}]", (fieldName ?? string.Empty).Replace("]", "]]")));
            }

            // When there are no clients and the caller is not the manufacturer, the empty list is
            // returned straight away: the database is not touched and TotalTaskCount is not set.
            if ((alClients.Count > 0) || manufacturer)
            {
                int maxntask = 0;
                using (SqlConnection FENMEROConnection = new SqlConnection())
                {
                    FENMEROConnection.ConnectionString = connectionString;
                    FENMEROConnection.Open();

                    // The optional custom columns are appended after a leading comma only when at
                    // least one was requested, so an empty list leaves the select list valid.
                    query = "SELECT QuoteWFTasks.*, Tasks.*, Quotes.QuoteNumber, Clients.ClientName, Quotes.QuoteName, Quotes.ProjectName,CNR.WFTriggers.Triggers, ShippingBranch.Name AS ShippingBranch " + ((customQualifiedFieldNames.Count > 0) ? ", " + String.Join(", ", customQualifiedFieldNames) : string.Empty);
                    query += " ,Quotes.PONumber, QHN.UserName, QH.EntryDate AS WorkflowStartTime ";
                    query += " FROM QuoteWFTasks JOIN Quotes WITH (NOLOCK) ON QuoteWFTasks.QuoteID = Quotes.QuoteID ";
                    // QH is the latest WorkflowStarted history entry per quote, with the enum's
                    // integer written into the SQL text. QHN joins back to that exact entry to
                    // pick up its UserName. Both joins are LEFT, so tasks whose quote has no start
                    // entry still appear, with NULL UserName and WorkflowStartTime.
                    query += string.Format(" LEFT JOIN (SELECT QuoteID, MAX(EntryDate) EntryDate FROM QuoteHistory WHERE HistoryAction ='{0}'  GROUP BY QuoteID ) AS QH ON QH.QuoteID = Quotes.QuoteID ", (int)Quotation.HistoryAction.WorkflowStarted);
                    query += " LEFT JOIN QuoteHistory AS QHN ON QHN.QuoteID = QH.QuoteID  AND QHN.EntryDate = QH.EntryDate ";
                    query += " JOIN Tasks WITH (NOLOCK) ON QuoteWFTasks.TaskID = Tasks.TaskID ";
                    query += " INNER JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";
                    query += " LEFT JOIN CNR.WFTriggers WITH (NOLOCK) ON CNR.WFTriggers.QuoteID = Quotes.QuoteID ";
                    query += " LEFT JOIN ShippingBranch WITH (NOLOCK) ON ShippingBranch.ShippingBranchID = Quotes.ShippingBranchID ";
                    // A NULL Deleted flag counts as not deleted. Quotes in Revision status are
                    // excluded, and tasks of the type bound to @TaskType are excluded as well.
                    query += " WHERE (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL) ";
                    query += " AND Quotes.Status <> '" + Convert.ToInt32(Quotation.QuoteStatus.Revision).ToString() + "'";
                    query += " AND Tasks.Type <> @TaskType ";

                    // Only limit to clients if we're not the manufacturer.
                    if (!manufacturer)
                    {
                        // Adds one equality per client, joined by OR. For two clients this gives
                        // "AND (Quotes.ClientID = 'a' OR Quotes.ClientID = 'b' ) ". The outer
                        // check guarantees at least one client reaches this branch, so a trailing
                        // OR always exists to strip.
                        query += "AND (";
                        foreach (NameGUID objNameGuid in alClients)
                        {
                            query += "Quotes.ClientID = '" + objNameGuid.ID.ToString() + "' OR ";
                        }
                        // LastIndexOf("OR") finds the separator appended by the last loop pass,
                        // and Remove cuts from there to the end. Default Guid text is lowercase
                        // hex, so a client ID cannot contain "OR".
                        query = query.Remove(query.LastIndexOf("OR"));
                        query += ") ";
                    }

                    // And then workflow groups.
                    query += "AND (QuoteWFTasks.WorkflowGroupID = '0' OR ";
                    // Workflow group 0 is always included. With groupIDs [3,7], the clause becomes
                    // "(... = '0' OR ... = '3' OR ... = '7' ) AND (" after trimming. With no
                    // groupIDs, the OR trimmed is the one after '0', so only group 0 is kept.
                    foreach (int objWorkflowGroupID in groupIDs)
                    {
                        query += "QuoteWFTasks.WorkflowGroupID = '" + objWorkflowGroupID.ToString() + "' OR ";
                    }
                    query = query.Remove(query.LastIndexOf("OR"));
                    // The status group is opened here. Active and WaitingOnMoldSchedule are always
                    // added, so the trim after the optional statuses always finds a trailing OR.
                    query += ") AND (";

                    // Show active tasks
                    query += "QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.Active).ToString() + "' OR ";

                    // Show waiting tasks
                    query += "QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.WaitingOnMoldSchedule).ToString() + "' OR ";

                    // Show inactive tasks if requested
                    if (showInactive)
                    {
                        // Inactive tasks are shown only on request, and Completed and Skipped
                        // tasks only when showFinished is set.
                        query += "QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.Inactive).ToString() + "' OR ";
                    }

                    // Show completed and skipped tasks if requested.
                    if (showFinished)
                    {
                        query += "QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.Completed).ToString() + "' OR ";
                        query += "QuoteWFTasks.Status = '" + ((int)QuoteTaskStatuses.Skipped).ToString() + "' OR ";
                    }

                    query = query.Remove(query.LastIndexOf("OR"));
                    query += ") ";
                    // orderBy is empty exactly when the sort option parsed as an enum value, so
                    // only then is the statement left unordered.
                    if (!string.IsNullOrEmpty(orderBy))
                    {
                        query += orderBy;
                    }

                    // Fill in the quote task list.
                    using (SqlCommand commQuoteTasks = new SqlCommand(query, FENMEROConnection))
                    {
                        // The excluded task type is bound as the @TaskType parameter rather than
                        // written into the SQL text.
                        commQuoteTasks.Parameters.AddWithValue("@TaskType", TaskTypes.Scripted);
                        commQuoteTasks.CommandType = CommandType.Text;
                        using (SqlDataReader readerQuoteTasks = commQuoteTasks.ExecuteReader())
                        {
                            while (readerQuoteTasks.Read())
                            {
                                // Columns are read by name from QuoteWFTasks.*, Tasks.* and the
                                // joined extras. Directly cast columns such as ID, Name, Notes,
                                // Required and QuoteNumber need non-NULL values of exactly the
                                // cast type. Type, Status and Priority go through Convert.ToInt32,
                                // so any integer column width works. Missing start, completion and
                                // workflow-start dates are mapped to DateTime.MinValue.
                                CALRILINQuoteTask o = new CALRILINQuoteTask();

                                // Fill in this workflow task
                                // Instance
                                o.Instance = (int)readerQuoteTasks["ID"];

                                // TaskID
                                o.TaskID = (int)readerQuoteTasks["TaskID"];

                                // Name
                                o.Name = (string)readerQuoteTasks["Name"];

                                // Type
                                o.Type = (TaskTypes)Convert.ToInt32(readerQuoteTasks["Type"]);

                                // Description
                                if (readerQuoteTasks["Description"] == DBNull.Value)
                                    o.Description = "";
                                else
                                    o.Description = (string)readerQuoteTasks["Description"];

                                // Message
                                if (readerQuoteTasks["Message"] == DBNull.Value)
                                    o.Message = "";
                                else
                                    o.Message = (string)readerQuoteTasks["Message"];

                                // Quote ID
                                o.QuoteID = (Guid)readerQuoteTasks["QuoteID"];

                                // Workflow group
                                o.GroupID = (int)readerQuoteTasks["WorkflowGroupID"];

                                // Workflow step
                                o.Step = (int)readerQuoteTasks["WorkflowStep"];

                                // Starting day
                                o.StartDay = (int)readerQuoteTasks["StartDay"];

                                // Length
                                o.Length = (int)readerQuoteTasks["Length"];

                                // Buffer days
                                o.BufferDays = (int)readerQuoteTasks["BufferDays"];

                                // Row
                                o.Row = (int)readerQuoteTasks["Row"];

                                // Starting date
                                if (readerQuoteTasks["StartDate"] != DBNull.Value)
                                    o.StartDate = (DateTime)readerQuoteTasks["StartDate"];
                                else
                                    o.StartDate = DateTime.MinValue;

                                // Completion date
                                if (readerQuoteTasks["CompletedDate"] != DBNull.Value)
                                    o.CompletedDate = (DateTime)readerQuoteTasks["CompletedDate"];
                                else
                                    o.CompletedDate = DateTime.MinValue;

                                // Note
                                o.Notes = (string)readerQuoteTasks["Notes"];

                                // Required
                                o.Required = (bool)readerQuoteTasks["Required"];

                                // Status
                                o.Status = (QuoteTaskStatuses)Convert.ToInt32(readerQuoteTasks["Status"]);

                                // % Complete
                                o.PercentComplete = (int)readerQuoteTasks["PercentComplete"];

                                // Is Ad-Hoc
                                o.IsAdHoc = (bool)readerQuoteTasks["IsAdHoc"];

                                // Priority
                                o.Priority = (QuoteTaskPriorities)Convert.ToInt32(readerQuoteTasks["Priority"]);

                                // Quote number
                                o.QuoteNumber = (string)readerQuoteTasks["QuoteNumber"];

                                //Unavailable Days - timeless days that don't count towards required days.
                                o.UnavailableDays = (int)readerQuoteTasks["UnavailableDays"];

                                //Line Item ID
                                if (readerQuoteTasks["LineItemID"] == DBNull.Value)
                                {
                                    // A task that is not tied to a line item gets Guid.Empty.
                                    o.LineItemID = Guid.Empty;
                                }
                                else
                                {
                                    o.LineItemID = (Guid)readerQuoteTasks["LineItemID"];
                                }

                                //Groupable
                                if (readerQuoteTasks["EmailGroup"] != DBNull.Value)
                                {
                                    // When EmailGroup is NULL, the property is left untouched
                                    // rather than assigned.
                                    o.EmailGroup = (bool)readerQuoteTasks["EmailGroup"];
                                }

                                // Client Name  
                                if (readerQuoteTasks["ClientName"] != DBNull.Value)
                                    o.ClientName = Convert.ToString(readerQuoteTasks["ClientName"]);

                                // Quote Name 
                                if (readerQuoteTasks["QuoteName"] != DBNull.Value)
                                    o.QuoteName = Convert.ToString(readerQuoteTasks["QuoteName"]);

                                // Project Name
                                if (readerQuoteTasks["ProjectName"] != DBNull.Value)
                                    o.ProjectName = Convert.ToString(readerQuoteTasks["ProjectName"]);

                                // Triggers
                                if (readerQuoteTasks["Triggers"] != DBNull.Value)
                                    o.Triggers = Convert.ToString(readerQuoteTasks["Triggers"]);

                                // Every requested custom field gets an entry, with an empty string
                                // for NULL, so each requested name is present in CustomFields.
                                foreach (string fieldName in customFields)
                                {
                                    if (readerQuoteTasks[fieldName] != DBNull.Value)
                                        o.CustomFields[fieldName] = readerQuoteTasks[fieldName].ToString();
                                    else
                                        o.CustomFields[fieldName] = string.Empty;
                                }

                                // When ShippingBranchID was requested and the quote has a branch,
                                // the raw ID text written by the loop is replaced with the branch
                                // name. Without a branch, the loop's value stays.
                                if (readerQuoteTasks["ShippingBranch"] != DBNull.Value && customFields.Contains("ShippingBranchID"))
                                {
                                    o.CustomFields["ShippingBranchID"] = Convert.ToString(readerQuoteTasks["ShippingBranch"]);
                                }

                                // UserName
                                if (readerQuoteTasks["UserName"] != DBNull.Value)
                                    o.UserName = Convert.ToString(readerQuoteTasks["UserName"]);


                                // PONumber
                                if (readerQuoteTasks["PONumber"] != DBNull.Value)
                                    o.PONumber = Convert.ToString(readerQuoteTasks["PONumber"]);

                                // WorkflowStartTime
                                if (readerQuoteTasks["WorkflowStartTime"] != DBNull.Value)
                                    o.WorkflowStartTime = (DateTime)readerQuoteTasks["WorkflowStartTime"];
                                else
                                    o.WorkflowStartTime = DateTime.MinValue;

                                returnList.Add(o);
                            }
                        }
                    }
                }

                // Sort ascending
                if (backendSort)
                    returnList.Sort(sortOption);

                // Get the page range, and update the total count.
                maxntask = returnList.Count;
                // The page is taken from the complete, already sorted list, so sorting must happen
                // first. maxntask keeps the count from before slicing: with 57 matches, startIndex
                // 20 and pageLength 10, items 20 to 29 are returned and TotalTaskCount is 57.
                returnList = returnList.GetRange(startIndex, pageLength);
                returnList.TotalTaskCount = maxntask;
            }

            return returnList;
        }

        /// <summary>
        /// Updates the WFTriggers
        /// </summary>
        /// <param name="quoteID"></param>
        /// <param name="triggers"></param>
        public static void UpdateWFTriggers(Guid quoteID, string triggers, string connectionString)
        {
            // Upserts the quote's trigger text: one query checks whether a row exists, and the
            // choice of UPDATE or INSERT is carried forward in the query string. Both commands
            // share one connection.
            using (SqlConnection FENMEROConnection = new SqlConnection(connectionString))
            {
                FENMEROConnection.Open();

                string query = "SELECT 1 FROM CNR.WFTriggers WHERE QuoteID = @QuoteID";
                using (SqlCommand cmdQuery = new SqlCommand(query, FENMEROConnection))
                {
                    cmdQuery.CommandType = CommandType.Text;
                    cmdQuery.Parameters.AddWithValue("QuoteID", quoteID);
                    bool recordExists = false;
                    // The reader is disposed before the second command runs, because a connection
                    // cannot run another command while a reader is open on it unless multiple
                    // active result sets are enabled.
                    using (SqlDataReader result = cmdQuery.ExecuteReader())
                    {
                        // HasRows is enough to detect existence, so no row is read.
                        recordExists = result.HasRows;
                    }

                    if (recordExists)
                    {
                        query = "UPDATE CNR.WFTriggers SET [Triggers] = @Triggers WHERE QuoteID = @QuoteID";
                    }
                    else
                    {
                        query = "INSERT INTO CNR.WFTriggers([QuoteID],[Triggers]) VALUES (@QuoteID, @Triggers)";
                    }
                }
                
                // Both the UPDATE and the INSERT use the same two parameters, so one binding
                // serves either statement.
                using (SqlCommand cmdUpdate = new SqlCommand(query, FENMEROConnection))
                {
                    cmdUpdate.CommandType = CommandType.Text;
                    cmdUpdate.Parameters.AddWithValue("QuoteID", quoteID);
                    cmdUpdate.Parameters.AddWithValue("Triggers", triggers);
                    cmdUpdate.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Searches the database.
        /// </summary>
        /// <param name="parameters">Parameters used to perform the search.</param>
        /// <returns>The collection of Delayed Release Search results.</returns>
        public static DelayedReleaseSearchResultCollection SearchForServiceCharges(string connectionString, DelayedReleaseSearchParameters parameters)
        {
            // This instance is replaced by the collection the Fill method creates through its out
            // parameter.
            DelayedReleaseSearchResultCollection searchResults = new DelayedReleaseSearchResultCollection();

            using (SqlConnection openSQLConnection = new SqlConnection(connectionString))
            {
                openSQLConnection.Open();
                using (SqlCommand searchQuery = new SqlCommand("CNR.SearchForServiceTypes", openSQLConnection))
                {
                    searchQuery.CommandType = CommandType.StoredProcedure;
                    // CommandTimeout is in seconds, so this value lets the procedure run far
                    // longer than the 30-second default.
                    searchQuery.CommandTimeout = 50000000;

                    searchQuery.Parameters.AddWithValue("ServiceTypeID", (int)parameters.SetupChargeType);
                    // For each text filter, a null or empty value is sent as DBNull so the
                    // procedure gets no value for it. Otherwise each '*' is turned into SQL's '%'
                    // wildcard; for example, "Spr*field" becomes "Spr%field".
                    if (string.IsNullOrEmpty(parameters.ClientName))
                    {
                        searchQuery.Parameters.AddWithValue("ClientName", DBNull.Value);
                    }
                    else
                    {
                        searchQuery.Parameters.AddWithValue("ClientName", parameters.ClientName.Replace('*', '%'));
                    }

                    if (string.IsNullOrEmpty(parameters.Address))
                    {
                        searchQuery.Parameters.AddWithValue("Address", DBNull.Value);
                    }
                    else
                    {
                        searchQuery.Parameters.AddWithValue("Address", parameters.Address.Replace('*', '%'));
                    }

                    if (string.IsNullOrEmpty(parameters.City))
                    {
                        searchQuery.Parameters.AddWithValue("City", DBNull.Value);
                    }
                    else
                    {
                        searchQuery.Parameters.AddWithValue("City", parameters.City.Replace('*', '%'));
                    }

                    if (string.IsNullOrEmpty(parameters.State))
                    {
                        searchQuery.Parameters.AddWithValue("State", DBNull.Value);
                    }
                    else
                    {
                        searchQuery.Parameters.AddWithValue("State", parameters.State.Replace('*', '%'));
                    }

                    if (string.IsNullOrEmpty(parameters.PostalCode))
                    {
                        searchQuery.Parameters.AddWithValue("PostalCode", DBNull.Value);
                    }
                    else
                    {
                        searchQuery.Parameters.AddWithValue("PostalCode", parameters.PostalCode.Replace('*', '%'));
                    }

                    if (string.IsNullOrEmpty(parameters.QuoteNum))
                    {
                        searchQuery.Parameters.AddWithValue("QuoteNum", DBNull.Value);
                    }
                    else
                    {
                        searchQuery.Parameters.AddWithValue("QuoteNum", parameters.QuoteNum.Replace('*', '%'));
                    }

                    using (SqlDataReader reader = searchQuery.ExecuteReader())
                    {
                        // The reader is consumed while the connection is still open, so mapping
                        // must finish inside these using blocks.
                        FillDelayedReleaseSearchResultsCollection(reader, parameters, out searchResults);
                    }
                }
            }

            return searchResults;
        }

        /// <summary>
        /// Fills a QuoteReleaseInformationCollection based on a quote/line item.
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="returnCollection"></param>
        /// <returns></returns>
        public static bool FillQuoteReleaseInformationCollection(System.Data.Common.DbDataReader reader, out QuoteReleaseInformationCollection returnCollection)
        {
            returnCollection = new QuoteReleaseInformationCollection();

            bool success = true;
            Guid quoteID;
            QuoteReleaseInformation quote = null;
            while (reader.Read())
            {
                if (reader["QuoteID"] != System.DBNull.Value)
                {
                    // The ID is parsed from its text form, so this works whether the provider
                    // returns a Guid or a string.
                    quoteID = new Guid(reader["QuoteID"].ToString());
                    if (quote == null || quote.QuoteID != quoteID)
                    {
                        quote = new QuoteReleaseInformation();
                        quote.QuoteID = quoteID;

                        if (reader["QuoteNumber"] != System.DBNull.Value)
                        {
                            quote.QuoteNumber = reader["QuoteNumber"].ToString();
                        }

                        if (reader["QuoteName"] != System.DBNull.Value)
                        {
                            quote.QuoteName = reader["QuoteName"].ToString();
                        }
                        returnCollection.Add(quote);
                    }

                    LineItemReleaseInformation lineItem = new LineItemReleaseInformation();

                    //Populate the Quantities
                    if (reader["OriginalQuantity"] != System.DBNull.Value)
                    {
                        // The available quantity is the original quantity minus the used quantity;
                        // for example, 10 original and 4 used leaves 6. If UsedQuantity is NULL,
                        // AvailableQuantity keeps the value the new object started with.
                        lineItem.TotalQuantity = Convert.ToInt32(reader["OriginalQuantity"]);
                        if (reader["UsedQuantity"] != System.DBNull.Value)
                        {
                            lineItem.AvailableQuantity = lineItem.TotalQuantity - Convert.ToInt32(reader["UsedQuantity"]);
                        }
                    }

                    //Populate the Number column
                    if (reader["LineNumber"] != System.DBNull.Value)
                    {
                        lineItem.Number = reader["LineNumber"].ToString();

                        // The number is the line number alone, or the line number and line item
                        // number joined by a hyphen; for example "3" or "3-2".
                        if (reader["LineItemNumber"] != System.DBNull.Value)
                        {
                            lineItem.Number = String.Format("{0}-{1}", reader["LineNumber"].ToString(), reader["LineItemNumber"].ToString());
                        }
                    }

                    //Populate the line item description.
                    if (reader["LineOneDescription"] != System.DBNull.Value)
                    {
                        // LineOneDescription takes priority, and Description is used only when the
                        // first is NULL.
                        lineItem.Description = reader["LineOneDescription"].ToString();
                    }
                    else if (reader["Description"] != System.DBNull.Value)
                    {
                        lineItem.Description = reader["Description"].ToString();
                    }

                    //Populate the MasterID
                    if (reader["LineItemMasterID"] != System.DBNull.Value)
                    {
                        lineItem.LineItemMasterID = new Guid(reader["LineItemMasterID"].ToString());
                    }

                    //Populate the LineItemID
                    if (reader["LineItemID"] != System.DBNull.Value)
                    {
                        lineItem.LineItemID = new Guid(reader["LineItemID"].ToString());
                    }


                    //Populate the release quantity;
                    lineItem.ReleaseQuantity = lineItem.AvailableQuantity;

                    // The release quantity defaults to the full available amount. Lines with
                    // nothing left (10 original, 10 used) are not added, yet their quote stays in
                    // the collection even if none of its lines qualify.
                    if (lineItem.AvailableQuantity > 0)
                    {
                        quote.LineItems.Add(lineItem);
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Retrieves data from the Data Layer and passes it out to an instance of DelayedReleaseSearchResult.
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="parametersUsed"></param>
        /// <param name="searchResults"></param>
        /// <returns></returns>
        public static bool FillDelayedReleaseSearchResultsCollection(System.Data.Common.DbDataReader reader, DelayedReleaseSearchParameters parametersUsed, out DelayedReleaseSearchResultCollection searchResults)
        {
            // Produces one result per row, with no grouping. NULL columns leave the matching
            // property at its initial value, and the method always returns true.
            bool success = true;
            searchResults = new DelayedReleaseSearchResultCollection();

            while (reader.Read())
            {
                DelayedReleaseSearchResult result = new DelayedReleaseSearchResult();

                if (reader["QuoteID"] != System.DBNull.Value)
                {
                    result.QuoteID = new System.Guid(reader["QuoteID"].ToString());
                }

                if (reader["QuoteNumber"] != System.DBNull.Value)
                {
                    result.QuoteNumber = reader["QuoteNumber"].ToString();
                }

                if (reader["ProjectName"] != System.DBNull.Value)
                {
                    result.ProjectName = reader["ProjectName"].ToString();
                }

                if (reader["QuoteName"] != System.DBNull.Value)
                {
                    result.QuoteName = reader["QuoteName"].ToString();
                }

                if (reader["ClientName"] != System.DBNull.Value)
                {
                    result.ClientName = reader["ClientName"].ToString();
                }

                //Sold To
                if (reader["Address1"] != System.DBNull.Value)
                {
                    result.SoldToAddress1 = reader["Address1"].ToString();
                }

                if (reader["Address2"] != System.DBNull.Value)
                {
                    result.SoldToAddress2 = reader["Address2"].ToString();
                }

                if (reader["City"] != System.DBNull.Value)
                {
                    result.SoldToCity = reader["City"].ToString();
                }

                if (reader["State"] != System.DBNull.Value)
                {
                    result.SoldToState = reader["State"].ToString();
                }

                if (reader["PostalCode"] != System.DBNull.Value)
                {
                    result.SoldToPostalCode = reader["PostalCode"].ToString();
                }

                //Job Information
                if (reader["JIAddress1"] != System.DBNull.Value)
                {
                    result.JobInfoAddress1 = reader["JIAddress1"].ToString();
                }

                if (reader["JIAddress2"] != System.DBNull.Value)
                {
                    result.JobInfoAddress2 = reader["JIAddress2"].ToString();
                }

                if (reader["JICity"] != System.DBNull.Value)
                {
                    result.JobInfoCity = reader["JICity"].ToString();
                }

                if (reader["JIState"] != System.DBNull.Value)
                {
                    result.JobInfoState = reader["JIState"].ToString();
                }

                if (reader["JIPostalCode"] != System.DBNull.Value)
                {
                    result.JobInfoPostalCode = reader["JIPostalCode"].ToString();
                }

                if (reader["Note"] != System.DBNull.Value)
                {
                    // Note holds compressed bytes: it is unzipped, and then only the text written
                    // by the quote owner is kept. A zero-length array is skipped, and the cast
                    // requires a binary column.
                    byte[] zippedData = (byte[])reader["Note"];

                    if (zippedData.Length != 0)
                    {
                        result.QuoteNotes = Zip.UnZipData(zippedData);
                        result.QuoteNotes = NotesHelper.GetTextFromNotesField(result.QuoteNotes, (int)NotesCreatedBy.QuoteOwner);
                    }
                }

                // SetAddress is called only after both the sold-to and the job-information fields
                // are filled, with the parameters that produced this search.
                result.SetAddress(parametersUsed);
                searchResults.Add(result);
            }

            return success;
        }

        /// <summary>
        /// Gets QuoteActivationInformation for given QuoteID(s) - passed as a comma seperated string list.
        /// </summary>
        /// <param name="quoteIDs"></param>
        /// <returns></returns>
        public static QuoteReleaseInformationCollection GetQuoteReleaseInformation(string connectionString, string quoteIDs, SetupChargeTypeCode releaseMode)
        {
            // The whole comma-separated list of quote IDs is sent as one parameter, so the stored
            // procedure is responsible for splitting it. The release mode is passed as its integer
            // value.
            QuoteReleaseInformationCollection quoteActivationInformation = new QuoteReleaseInformationCollection();

            using (SqlConnection openSQLConnection = new SqlConnection(connectionString))
            {
                openSQLConnection.Open();
                using (SqlCommand instructionQuery = new SqlCommand("CNR.GetQuoteReleaseInformation", openSQLConnection))
                {
                    instructionQuery.CommandType = CommandType.StoredProcedure;
                    instructionQuery.Parameters.AddWithValue("@QuoteIDs", quoteIDs);
                    instructionQuery.Parameters.AddWithValue("@ReleaseMode", (int)releaseMode);

                    using (SqlDataReader reader = instructionQuery.ExecuteReader())
                    {
                        FillQuoteReleaseInformationCollection(reader, out quoteActivationInformation);
                    }
                }
            }

            return quoteActivationInformation;
        }

        /// <summary>
        /// Gets the number of units to activate for a line item master or a line item of a quote.
        /// </summary>
        /// <param name="quoteID"></param>
        /// <returns></returns>
        public static int GetUnitsToActivate(string connectionString, string quoteID, Guid lineItemMasterID, Guid lineItemID, SetupChargeTypeCode releaseMode)
        {
            Int32 parentLineCount = 0;
            string query = "";
            string releaseType = "";
            // Only DeferredScreen maps to "DS". Any other mode sends an empty string and counts only
            // lines whose Field11 is empty.
            if (releaseMode == SetupChargeTypeCode.DeferredScreen)
            {
                releaseType = "DS";
            }

            // There are two query shapes. Without a line item, the query counts lines of the given
            // master whose Field11 equals the release type. With a line item, it counts lines in
            // the quote that share that item's Field11, which must also equal the release type, so
            // an item with another Field11 gives zero. For example, a master with 5 lines, 3 of
            // them "DS", returns 3 for DeferredScreen.
            if (lineItemID == Guid.Empty)
            {
                query = "SELECT Count(LI.LineNumber) as CHILDLINESCOUNT from LineItems LI ";
                query = query + "Inner Join LineItemMaster LIM On LIM.LineItemMasterID=LI.LineItemMasterID ";
                // GROUP BY makes the query return no row at all when nothing matches, which leaves
                // the result at 0.
                query = query + "WHERE (LIM.QuoteID = @QuoteID AND LIM.LineItemMasterID=@LineItemMasterID AND  (LI.Field11 = @ReleaseType)) Group By LI.LineItemMasterID";

            }
            else
            {
                query = "SELECT Count(LI.LineNumber) as CHILDLINESCOUNT from LineItems LI ";
                query = query + "Inner Join LineItemMaster LIM On LIM.LineItemMasterID = LI.LineItemMasterID ";
                query = query + "INNER JOIN LineItems LI1 ON LI.Field11 = LI1.Field11 ";
                query = query + "WHERE (LIM.QuoteID = @QuoteID AND LI1.LineItemID = @LineItemID AND (LI.Field11 = @ReleaseType)) Group By LI1.LineItemID";
            }

            using (SqlConnection openSQLConnection = new SqlConnection(connectionString))
            {
                openSQLConnection.Open();
                using (SqlCommand instructionQuery = new SqlCommand(query, openSQLConnection))
                {
                    instructionQuery.CommandType = CommandType.Text;
                    instructionQuery.Parameters.AddWithValue("@QuoteID", quoteID);
                    instructionQuery.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID.ToString());
                    instructionQuery.Parameters.AddWithValue("@ReleaseType", releaseType);
                    if (lineItemID != Guid.Empty)
                    {
                        instructionQuery.Parameters.AddWithValue("@LineItemID", lineItemID);
                    }

                    using (SqlDataReader reader = instructionQuery.ExecuteReader())
                    {

                        while (reader.Read())
                        {
                            if (reader["CHILDLINESCOUNT"] != DBNull.Value)
                            {
                                // The first non-NULL count is used. A failed parse leaves
                                // parentLineCount at 0.
                                Int32.TryParse(reader["CHILDLINESCOUNT"].ToString(), out parentLineCount);
                                break;
                            }
                        }
                    }
                }
            }

            return parentLineCount;
        }

        /// <summary>
        /// Returns the lookup field for the shipping branch. When several rows match, the last one
        /// read wins; no match gives an empty string, and a NULL value also gives an empty string.
        /// </summary>
        public static string GetClientLookupField(string connectionString, string shippingBranch)
        {
            string clientLookupField = string.Empty;
            using (SqlConnection openSQLConnection = new SqlConnection(connectionString))
            {
                openSQLConnection.Open();
                using (SqlCommand query = new SqlCommand("Select ClientLookupField from CNR.BuyoutClientLookup  where ShippingBranch = @ShippingBranch", openSQLConnection))
                {
                    query.Parameters.AddWithValue("@ShippingBranch", shippingBranch);
                    using (SqlDataReader reader = query.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            clientLookupField = reader["ClientLookupField"].ToString();
                        }
                    }
                }
            }
            return clientLookupField;
        }

        /// <summary>
        /// Returns the line numbers of the quote's masters in ascending LineNumber order. An empty
        /// ID list returns every master of the quote.
        /// </summary>
        public static List<string> GetLineItemMasterNumber(Guid quoteID, List<string> oMasterIDs, string connectionString)
        {
            List<string> oLineNumbers = new List<string>();
            string sSql = "SELECT LIM.LineNumber FROM LineItemMaster LIM  WHERE LIM.QuoteID = @QuoteId";
            if (oMasterIDs.Count > 0)
            {
                List<string> masterIDParameters = new List<string>();
                for (int index = 0; index < oMasterIDs.Count; index++)
                {
                    // One placeholder is made per ID, so three IDs produce
                    // "@MasterID0,@MasterID1,@MasterID2" in the IN list, each bound separately
                    // below.
                    masterIDParameters.Add("@MasterID" + index);
                }
                string sMasterIDs = string.Join(",", masterIDParameters.ToArray());
                sSql += @" AND LIM.LineItemMasterID IN (" + sMasterIDs + ")";
            }

            sSql += @" ORDER BY LIM.LineNumber ASC";

            using (SqlConnection openSQLConnection = new SqlConnection(connectionString))
            {
                using(SqlCommand query = new SqlCommand(sSql, openSQLConnection))
                {
                    openSQLConnection.Open();
                    query.CommandType = CommandType.Text;
                    query.Parameters.AddWithValue("@QuoteId", quoteID);
                    for (int index = 0; index < oMasterIDs.Count; index++)
                    {
                        // Surrounding single quotes are trimmed, so "'abc'" and "abc" bind the
                        // same value, and a null entry binds an empty string.
                        query.Parameters.AddWithValue("@MasterID" + index, (oMasterIDs[index] ?? string.Empty).Trim('\''));
                    }
                    using (SqlDataReader reader = query.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            oLineNumbers.Add(reader["LineNumber"].ToString());
                        }
                    }
                }
            }

            return oLineNumbers;
        }

        public static List<string> GetLineItemMasterLocations(Guid quoteID, List<string> oMasterIDs, string connectionString)
        {
            List<string> oLineNumbers = new List<string>();
            // Each master's Room comes from one of its line items through dbo.uncompressdata. TOP
            // 1 has no ORDER BY, so which item supplies the value is left to the server. A master
            // with no line items yields NULL, which is read as an empty string.
            string sSql = @"SELECT (SELECT TOP 1  dbo.uncompressdata(RoomComp) FROM LineItems LI WHERE LI.LineItemMasterID=LIM.LineItemMasterID) AS Room
                                              FROM LineItemMaster LIM WHERE LIM.QuoteID = @QuoteId";
            // The filter and the LineNumber ordering match GetLineItemMasterNumber, so both
            // methods return their values in the same master order for the same arguments.
            if (oMasterIDs.Count > 0)
            {
                List<string> masterIDParameters = new List<string>();
                for (int index = 0; index < oMasterIDs.Count; index++)
                {
                    masterIDParameters.Add("@MasterID" + index);
                }
                string sMasterIDs = string.Join(",", masterIDParameters.ToArray());
                sSql += @" AND LIM.LineItemMasterID IN (" + sMasterIDs + ")";
            }

            sSql += @" ORDER BY LIM.LineNumber ASC";

            using (SqlConnection openSQLConnection = new SqlConnection(connectionString))
            {
                using (SqlCommand query = new SqlCommand(sSql, openSQLConnection))
                {
                    openSQLConnection.Open();
                    query.CommandType = CommandType.Text;
                    query.Parameters.AddWithValue("@QuoteId", quoteID);
                    for (int index = 0; index < oMasterIDs.Count; index++)
                    {
                        // IDs are trimmed of single quotes and null entries become empty strings,
                        // as in GetLineItemMasterNumber.
                        query.Parameters.AddWithValue("@MasterID" + index, (oMasterIDs[index] ?? string.Empty).Trim('\''));
                    }
                    using (SqlDataReader reader = query.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            oLineNumbers.Add(reader["Room"].ToString());
                        }
                    }
                }
            }
            
            return oLineNumbers;
        }
        #endregion
        #endregion
    }
}
