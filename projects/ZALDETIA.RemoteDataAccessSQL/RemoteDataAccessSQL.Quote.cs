/*
 * Reads quote workflow data from a SQL Server database for the workflow screens, opening a fresh
 * connection from sDataBaseLocation in each public method. The first two methods first call
 * GetLicensedClientsForUser and stop with an empty list unless the user has licensed clients or is
 * a manufacturer. They then build a SQL string that limits rows to those clients, read every
 * matching row into a list, sort it in memory, record the full count and cut out one page. The
 * custom-process query filters by workflow group, brand and sales territory and leaves ordering to
 * SQL. The last method walks a workflow's task links to order its custom-process task templates.
 */
using TormeVex.NameValue;
using TormeVex;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL
    {

        #region GetQuoteWFInfosForUser

        /// <summary>
        /// Returns one page of open quote workflows visible to the user, each with its overdue task
        /// count, next due date and steps. Rows are sorted by eOption before paging, and the steps
        /// are loaded only for the rows kept on the page.
        /// </summary>
        public override QuoteWFInfoList GetQuoteWFInfosForUser(Guid userID, bool manufacturer, int iStartIndex, int iPageLength, QuoteWFInfoSortOptions eOption)
        {
            string strSQLQuery = null;
            QuoteWFInfoList qwiData = new QuoteWFInfoList();
            // Licensing decides visibility: a non-manufacturer sees only quotes whose ClientID is
            // in this list.
            NameGUIDList guidLicensedClients = GetLicensedClientsForUser(userID, manufacturer, LicensedModules.Quotes.ToString());

            // A non-manufacturer with no licensed clients gets the empty list back without any
            // database access. This check also guarantees that the client filter built below has
            // at least one term.
            if (guidLicensedClients.Count > 0 || manufacturer)
            {
                using (SqlConnection cnCOMMERCIAL = new SqlConnection())
                {
                    cnCOMMERCIAL.ConnectionString = sDataBaseLocation;
                    cnCOMMERCIAL.Open();

                    // Columns such as QuoteID, UserContext, WorkflowID, StartDate, TotalDays and
                    // OriginalUser, which are read below but not named here, come from
                    // QuoteWFInfos.*.
                    strSQLQuery = "SELECT QuoteWFInfos.*, Quotes.QuoteNumber, Quotes.WorkflowQueueStatus, Quotes.WorkflowQueueLastChangedDate, Quotes.ClientID, Quotes.ConstructionType, Quotes.ConstructionSubType, Clients.ClientName, ";
                    // Correlated subquery counting the quote's tasks in the Overdue status,
                    // skipping tasks flagged as deleted; a NULL Deleted flag counts as not
                    // deleted.
                    strSQLQuery += "OverdueTaskCount = (SELECT COUNT(1) FROM QuoteWFTasks WHERE QuoteWFTasks.QuoteID = QuoteWFInfos.QuoteID ";
                    strSQLQuery += "AND QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Overdue).ToString() + "' AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL)), ";
                    // Day offset of the earliest end among active or overdue tasks: start day plus
                    // length plus buffer, less one because the start day is itself the first day.
                    // For example, StartDay 3, Length 2 and BufferDays 1 gives 3 + 2 + 1 - 1 = 5.
                    // It is NULL when the quote has no such task.
                    strSQLQuery += "NextDueDay = (SELECT MIN(QuoteWFTasks.StartDay + QuoteWFTasks.Length + QuoteWFTasks.BufferDays - 1) FROM QuoteWFTasks WHERE QuoteWFTasks.QuoteID = QuoteWFInfos.QuoteID ";
                    strSQLQuery += "AND (QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Overdue).ToString() + "' OR QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Active).ToString() + "') ";
                    strSQLQuery += "AND (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL)) ";
                    strSQLQuery += "FROM QuoteWFInfos ";
                    // WITH (NOLOCK) reads without taking shared locks, so the joined quote and
                    // client data may include uncommitted changes.
                    strSQLQuery += "JOIN Quotes WITH (NOLOCK) ON QuoteWFInfos.QuoteID = Quotes.QuoteID ";
                    strSQLQuery += "JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";
                    // Only workflows not yet marked completed are listed, and quotes still in the
                    // plain Quote status are left out.
                    strSQLQuery += "WHERE QuoteWFInfos.Completed = '0' ";
                    strSQLQuery += "AND Quotes.Status <> '" + System.Convert.ToInt32(Quotation.QuoteStatus.Quote).ToString() + "'";

                    if (manufacturer == false)
                    {
                        // Builds an OR chain with one term per licensed client, such as
                        // "Quotes.ClientID = 'a' OR Quotes.ClientID = 'b' OR ".
                        strSQLQuery += "AND (";
                        foreach (NameGUID licensedClient in guidLicensedClients)
                        {
                            strSQLQuery += "Quotes.ClientID = '" + licensedClient.ID.ToString() + "' OR ";
                        }
                        // Cuts the string from the last "OR" to its end, dropping the trailing "OR
                        // " so that only the closing parenthesis follows. The guard at the top
                        // ensures the list is not empty here, so an "OR" is always present.
                        strSQLQuery = strSQLQuery.Remove(strSQLQuery.LastIndexOf("OR"));
                        strSQLQuery += ")";
                    }

                    using (SqlCommand cmCOMMERCIAL = new SqlCommand(strSQLQuery, cnCOMMERCIAL))
                    {
                        cmCOMMERCIAL.CommandType = CommandType.Text;
                        cmCOMMERCIAL.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader drCOMMERCIAL = cmCOMMERCIAL.ExecuteReader())
                        {
                            while (drCOMMERCIAL.Read())
                            {
                                QuoteWFInfo qwiQuote = new QuoteWFInfo();

                                qwiQuote.QuoteID = (Guid)drCOMMERCIAL["QuoteID"];
                                qwiQuote.QuoteNumber = (string)drCOMMERCIAL["QuoteNumber"];
                                qwiQuote.Client = (Guid)drCOMMERCIAL["ClientID"];
                                // The reader's IsDBNull is checked by ordinal first, so a NULL
                                // column becomes an empty string or zero instead of failing the
                                // cast.
                                qwiQuote.ClientName = drCOMMERCIAL.IsDBNull(drCOMMERCIAL.GetOrdinal("ClientName")) ? string.Empty : (string)drCOMMERCIAL["ClientName"];
                                // A NULL user context maps to the enum member with value 0.
                                qwiQuote.UserContext = (UserContexts)(drCOMMERCIAL.IsDBNull(drCOMMERCIAL.GetOrdinal("UserContext")) ? 0 : System.Convert.ToInt32(drCOMMERCIAL["UserContext"]));
                                qwiQuote.Segment = drCOMMERCIAL.IsDBNull(drCOMMERCIAL.GetOrdinal("ConstructionType")) ? 0 : Convert.ToInt32(drCOMMERCIAL["ConstructionType"]);
                                qwiQuote.OrderType = drCOMMERCIAL.IsDBNull(drCOMMERCIAL.GetOrdinal("ConstructionSubType")) ? 0 : Convert.ToInt32(drCOMMERCIAL["ConstructionSubType"]);

                                // A quote with no workflow queue status is shown at step 0.
                                if (drCOMMERCIAL["WorkflowQueueStatus"] == System.DBNull.Value)
                                {
                                    qwiQuote.CurrentStepID = 0;
                                }
                                else
                                {
                                    qwiQuote.CurrentStepID = System.Convert.ToInt32(drCOMMERCIAL["WorkflowQueueStatus"]);
                                }
                                // DateTime.MinValue marks a quote whose queue status was never
                                // changed.
                                if (drCOMMERCIAL["WorkflowQueueLastChangedDate"] == System.DBNull.Value)
                                {
                                    qwiQuote.LastUpdated = DateTime.MinValue;
                                }
                                else
                                {
                                    qwiQuote.LastUpdated = (DateTime)drCOMMERCIAL["WorkflowQueueLastChangedDate"];
                                }

                                // WorkflowID and TotalDays are unboxed directly, so these columns
                                // must hold non-null int values.
                                qwiQuote.WorkflowID = (int)(drCOMMERCIAL)["WorkflowID"];
                                // When StartDate is NULL the property is left as the object
                                // already had it, and NextDueDate below is then computed from that
                                // value.
                                if (drCOMMERCIAL["StartDate"] != System.DBNull.Value)
                                {
                                    qwiQuote.StartDate = (DateTime)drCOMMERCIAL["StartDate"];
                                }
                                qwiQuote.TotalDays = (int)drCOMMERCIAL["TotalDays"];
                                // The name lookup in SqlDataReader falls back to a
                                // case-insensitive match, so "OverDueTaskCount" finds the
                                // OverdueTaskCount alias from the query.
                                qwiQuote.OverdueTaskCount = (int)drCOMMERCIAL["OverDueTaskCount"];
                                if (drCOMMERCIAL["NextDueDay"] != System.DBNull.Value)
                                {
                                    // Converts the day offset into a date. For example, StartDate
                                    // 1 March with NextDueDay 5 gives 6 March. NextDueDate is left
                                    // untouched when no active or overdue task exists.
                                    qwiQuote.NextDueDate = qwiQuote.StartDate.AddDays((int)drCOMMERCIAL["NextDueDay"]);
                                }

                                if (drCOMMERCIAL["OriginalUser"] == System.DBNull.Value)
                                {
                                    qwiQuote.OriginalUser = Guid.Empty;
                                }
                                else
                                {
                                    qwiQuote.OriginalUser = (Guid)drCOMMERCIAL["OriginalUser"];
                                }

                                qwiData.Add(qwiQuote);
                            }
                        }
                    }

                    // Sorting is done in memory over every matching row, not in SQL, so the page
                    // boundaries depend on eOption.
                    qwiData.Sort(eOption);
                    // The count is taken before paging so that TotalQuoteCount reports every
                    // matching workflow, not just the page size.
                    int count = qwiData.Count;
                    // The page is cut by the list's own GetRange using the caller's start index
                    // and page length, and it replaces the full list.
                    qwiData = qwiData.GetRange(iStartIndex, iPageLength);
                    qwiData.TotalQuoteCount = count;

                    // Steps are fetched per quote through the still-open connection, so this loop
                    // must stay inside the using block. Only rows on the page incur these extra
                    // queries.
                    foreach (QuoteWFInfo qwiQuote in qwiData)
                    {
                        qwiQuote.Steps = GetStepsForQuote(qwiQuote.QuoteID, cnCOMMERCIAL);
                    }
                }
            }
            // Returns an empty list when the licensing check fails, otherwise the paged list.
            return qwiData;
        }

        #endregion

        #region GetQuoteTasksForUser

        /// <summary>
        /// Returns one page of non-custom-process workflow tasks on the user's licensed quotes.
        /// Results are limited to group 0 plus the given workflow groups. Active and overdue tasks
        /// are always included, inactive tasks only when bShowInactive is set, and completed and
        /// skipped tasks only when bShowFinished is set.
        /// </summary>
        public override QuoteTaskList GetQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, QuoteTaskSortOptions eOption)
        {
            string strSQLQuery = null;
            QuoteTaskList qtData = new QuoteTaskList();
            // Same licensing rule as the workflow list: a non-manufacturer is limited to these
            // clients, and an empty list returns nothing.
            NameGUIDList guidLicensedClients = GetLicensedClientsForUser(userID, manufacturer, LicensedModules.Quotes.ToString());

            if (guidLicensedClients.Count > 0 || manufacturer)
            {
                using (SqlConnection cnCOMMERCIAL = new SqlConnection())
                {
                    cnCOMMERCIAL.ConnectionString = sDataBaseLocation;
                    cnCOMMERCIAL.Open();
                    // QuoteWFTasks.* and Tasks.* both contain TaskID; reading by name returns the
                    // first match, and the join makes both values equal.
                    strSQLQuery = "SELECT QuoteWFTasks.*, Tasks.*, Quotes.QuoteNumber, Clients.ClientName, Quotes.QuoteName, Quotes.ProjectName ";
                    strSQLQuery += " FROM QuoteWFTasks JOIN Quotes WITH (NOLOCK) ON QuoteWFTasks.QuoteID = Quotes.QuoteID ";
                    strSQLQuery += "JOIN Tasks WITH (NOLOCK) ON QuoteWFTasks.TaskID = Tasks.TaskID ";
                    strSQLQuery += " INNER JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";
                    strSQLQuery += "WHERE (QuoteWFTasks.Deleted = '0' OR QuoteWFTasks.Deleted IS NULL) ";
                    strSQLQuery += "AND Quotes.Status <> '" + System.Convert.ToInt32(Quotation.QuoteStatus.Quote).ToString() + "'";
                    // @TaskType is bound below to TaskTypes.CustomProcess, so this query excludes
                    // exactly the tasks that GetCustomProcessQuoteTasksForUser returns.
                    strSQLQuery += "AND Tasks.Type <> @TaskType ";
                    if (manufacturer == false)
                    {
                        strSQLQuery += "AND (";
                        foreach (NameGUID licensedClient in guidLicensedClients)
                        {
                            strSQLQuery += "Quotes.ClientID = '" + licensedClient.ID.ToString() + "' OR ";
                        }
                        // Drops the trailing "OR " of the client chain. It is safe here because
                        // the licensing guard ensures at least one client term.
                        strSQLQuery = strSQLQuery.Remove(strSQLQuery.LastIndexOf("OR"));
                        strSQLQuery += ") ";
                    }

                    // Tasks in group 0 are always visible. Because this term already ends in "OR
                    // ", the trim below works even when groupIDs is empty, leaving
                    // "(QuoteWFTasks.WorkflowGroupID = '0' )".
                    strSQLQuery += "AND (QuoteWFTasks.WorkflowGroupID = '0' OR ";
                    foreach (int iGroupID in groupIDs)
                    {
                        strSQLQuery += "QuoteWFTasks.WorkflowGroupID = '" + iGroupID.ToString() + "' OR ";
                    }
                    strSQLQuery = strSQLQuery.Remove(strSQLQuery.LastIndexOf("OR"));
                    strSQLQuery += ") AND (";
                    // Active and Overdue are always appended, so the status chain always has a
                    // trailing "OR " for the trim on the status list to remove.
                    strSQLQuery += "QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Active).ToString() + "' OR ";
                    strSQLQuery += "QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Overdue).ToString() + "' OR ";
                    if (bShowInactive)
                    {
                        strSQLQuery += "QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Inactive).ToString() + "' OR ";
                    }
                    if (bShowFinished)
                    {
                        strSQLQuery += "QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Completed).ToString() + "' OR ";
                        strSQLQuery += "QuoteWFTasks.Status = '" + System.Convert.ToInt32(QuoteTaskStatuses.Skipped).ToString() + "' OR ";
                    }
                    strSQLQuery = strSQLQuery.Remove(strSQLQuery.LastIndexOf("OR"));
                    strSQLQuery += ") ";

                    using (SqlCommand cmCOMMERCIAL = new SqlCommand(strSQLQuery, cnCOMMERCIAL))
                    {
                        // The enum value itself is passed as the parameter value for the
                        // comparison against Tasks.Type.
                        cmCOMMERCIAL.Parameters.AddWithValue("@TaskType", TaskTypes.CustomProcess);
                        cmCOMMERCIAL.CommandType = CommandType.Text;
                        cmCOMMERCIAL.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader drCOMMERCIAL = cmCOMMERCIAL.ExecuteReader())
                        {
                            while (drCOMMERCIAL.Read())
                            {
                                QuoteTask qtTask = new QuoteTask();

                                // Maps one joined row to a QuoteTask. Columns read with a plain
                                // cast, such as Notes, Required, IsAdHoc, Priority and
                                // UnavailableDays, must be non-null in the database for the cast
                                // to succeed.
                                qtTask.Instance = (int)drCOMMERCIAL["ID"];
                                qtTask.TaskID = (int)drCOMMERCIAL["TaskID"];
                                qtTask.Name = (string)drCOMMERCIAL["Name"];
                                qtTask.Type = (TaskTypes)System.Convert.ToInt32(drCOMMERCIAL["Type"]);
                                if (drCOMMERCIAL["Description"] == System.DBNull.Value)
                                {
                                    qtTask.Description = "";
                                }
                                else
                                {
                                    qtTask.Description = (string)drCOMMERCIAL["Description"];
                                }
                                if (drCOMMERCIAL["Message"] == System.DBNull.Value)
                                {
                                    qtTask.Message = "";
                                }
                                else
                                {
                                    qtTask.Message = (string)drCOMMERCIAL["Message"];
                                }
                                qtTask.QuoteID = (Guid)drCOMMERCIAL["QuoteID"];
                                qtTask.GroupID = (int)drCOMMERCIAL["WorkflowGroupID"];
                                qtTask.Step = (int)drCOMMERCIAL["WorkflowStep"];
                                qtTask.StartDay = (int)drCOMMERCIAL["StartDay"];
                                qtTask.Length = (int)drCOMMERCIAL["Length"];
                                qtTask.BufferDays = (int)drCOMMERCIAL["BufferDays"];
                                qtTask.Row = (int)drCOMMERCIAL["Row"];
                                // Missing start and completion dates are represented by
                                // DateTime.MinValue.
                                if (drCOMMERCIAL["StartDate"] != System.DBNull.Value)
                                {
                                    qtTask.StartDate = (DateTime)drCOMMERCIAL["StartDate"];
                                }
                                else
                                {
                                    qtTask.StartDate = DateTime.MinValue;
                                }
                                if (drCOMMERCIAL["CompletedDate"] != System.DBNull.Value)
                                {
                                    qtTask.CompletedDate = (DateTime)drCOMMERCIAL["CompletedDate"];
                                }
                                else
                                {
                                    qtTask.CompletedDate = DateTime.MinValue;
                                }
                                qtTask.Notes = (string)drCOMMERCIAL["Notes"];
                                qtTask.Required = (bool)drCOMMERCIAL["Required"];
                                qtTask.Status = (QuoteTaskStatuses)System.Convert.ToInt32(drCOMMERCIAL["Status"]);
                                // A boxed int can only be unboxed as int, so the value is unboxed
                                // first and then converted to float.
                                qtTask.PercentComplete = (float)(int)drCOMMERCIAL["PercentComplete"];
                                qtTask.IsAdHoc = (bool)drCOMMERCIAL["IsAdHoc"];
                                // A NULL silent-process flag is treated as false; the && stops the
                                // bool cast from running on DBNull.
                                qtTask.IsSilentProcess = ((drCOMMERCIAL["IsSilentProcess"] != System.DBNull.Value) && ((bool)drCOMMERCIAL["IsSilentProcess"]));
                                qtTask.Priority = (QuoteTaskPriorities)System.Convert.ToInt32(drCOMMERCIAL["Priority"]);
                                qtTask.QuoteNumber = (string)drCOMMERCIAL["QuoteNumber"];
                                qtTask.UnavailableDays = (int)drCOMMERCIAL["UnavailableDays"];
                                if (drCOMMERCIAL["LineItemID"] == System.DBNull.Value)
                                {
                                    qtTask.LineItemID = Guid.Empty;
                                }
                                else
                                {
                                    qtTask.LineItemID = (Guid)drCOMMERCIAL["LineItemID"];
                                }
                                // EmailGroup, ClientName, QuoteName and ProjectName are set only
                                // when the column has a value, otherwise they keep the QuoteTask
                                // defaults.
                                if (drCOMMERCIAL["EmailGroup"] != DBNull.Value)
                                {
                                    qtTask.EmailGroup = (bool)drCOMMERCIAL["EmailGroup"];
                                }
                                if (drCOMMERCIAL["ClientName"] != DBNull.Value)
                                {
                                    qtTask.ClientName = System.Convert.ToString(drCOMMERCIAL["ClientName"]);
                                }
                                    

                                if (drCOMMERCIAL["QuoteName"] != DBNull.Value)
                                {
                                    qtTask.QuoteName = System.Convert.ToString(drCOMMERCIAL["QuoteName"]);
                                }
                                    

                                if (drCOMMERCIAL["ProjectName"] != DBNull.Value)
                                {
                                    qtTask.ProjectName = System.Convert.ToString(drCOMMERCIAL["ProjectName"]);
                                }

                                qtData.Add(qtTask);
                            }
                        }
                    }

                    // As in the workflow list, all rows are sorted in memory, the full count is
                    // kept in TotalTaskCount, and only the requested page is returned.
                    qtData.Sort(eOption);
                    int count = qtData.Count;
                    qtData = qtData.GetRange(iStartIndex, iPageLength);
                    qtData.TotalTaskCount = count;
                }

            }
            return qtData;
        }

        #endregion


        #region GetCustomProcessQuoteTasksForUser

        /// <summary>
        /// Returns every active or overdue custom-process task tied to a special-order line item,
        /// with brand, client, territory, engineering dates and decompressed change comments.
        /// Results are filtered by workflow group and, when given, by brand and sales territory.
        /// The result is not paged and is ordered by quote number and line numbers in SQL.
        /// </summary>
        public override QuoteTaskList GetCustomProcessQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, List<int> brandIDs, List<int> salesTerritories)
        {
            StringBuilder sbQuery = new StringBuilder();

            QuoteTaskList qtData = new QuoteTaskList();

            using (SqlConnection cnCOMMERCIAL = new SqlConnection())
            {
                cnCOMMERCIAL.ConnectionString = sDataBaseLocation;
                cnCOMMERCIAL.Open();

                // LISOU, LI, LIM, C and ST are the table aliases defined in the joins below;
                // ST.Name is returned as Territory.
                sbQuery.Append("SELECT QuoteWFTasks.*, Tasks.*, LISOU.SpecialOrderChangesDocumentComp, Brands.DisplayName, C.ClientName, ST.Name as Territory");
                sbQuery.Append(", Quotes.QuoteNumber,Quotes.EngineeringDate, Quotes.FirstSentToEngineeringDate, Quotes.QuoteName, Quotes.ProjectName ");
                sbQuery.AppendLine("FROM QuoteWFTasks ");
                sbQuery.AppendLine("INNER JOIN Quotes WITH (NOLOCK) ON QuoteWFTasks.QuoteID = Quotes.QuoteID ");
                sbQuery.AppendLine("INNER JOIN Tasks WITH (NOLOCK) ON QuoteWFTasks.TaskID = Tasks.TaskID ");
                // The inner joins keep only tasks whose line item has a master row and a
                // special-order unit row, while the left joins keep tasks that have no brand or no
                // sales territory.
                sbQuery.AppendLine("INNER JOIN LineItems LI WITH (NOLOCK) ON QuoteWFTasks.LineItemID = LI.LineItemID ");
                sbQuery.AppendLine("INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID ");
                sbQuery.AppendLine("LEFT JOIN Brands WITH (NOLOCK) ON Brands.BrandID = LIM.BrandID");
                sbQuery.AppendLine("INNER JOIN LineItemsSpecialOrderUnit LISOU WITH (NOLOCK) ON LISOU.LineItemID=LI.LineItemID");
                sbQuery.AppendLine("INNER JOIN Clients C WITH (NOLOCK) ON C.ClientID = Quotes.ClientID ");
                sbQuery.AppendLine("LEFT JOIN SalesTerritories ST WITH (NOLOCK) ON C.SalesTerritoryID = ST.ID");
                sbQuery.AppendLine("WHERE (QuoteWFTasks.Deleted = 0 OR QuoteWFTasks.Deleted IS NULL) ");
                // Status values are inlined as numbers here, unquoted, unlike the quoted strings
                // in the other queries.
                sbQuery.AppendLine("AND Quotes.Status <> " + System.Convert.ToInt32(Quotation.QuoteStatus.Quote).ToString());
                sbQuery.AppendLine("AND Tasks.Type = @TaskType ");
                sbQuery.Append("AND (QuoteWFTasks.Status = " + System.Convert.ToInt32(QuoteTaskStatuses.Active).ToString());
                sbQuery.AppendLine(" OR QuoteWFTasks.Status = " + System.Convert.ToInt32(QuoteTaskStatuses.Overdue).ToString() + ")");
                // Group 0 is always included, and each given group adds an OR term, for example
                // "(QuoteWFTasks.WorkflowGroupID = 0 OR QuoteWFTasks.WorkflowGroupID = 4)". An
                // empty list leaves only group 0.
                sbQuery.Append("AND (QuoteWFTasks.WorkflowGroupID = 0");
                foreach (int i in groupIDs)
                {
                    sbQuery.Append(" OR QuoteWFTasks.WorkflowGroupID = " + i.ToString());
                }
                sbQuery.AppendLine(") ");

                // An empty brandIDs list adds no brand filter. Otherwise, line items with no
                // brand, either 0 or NULL, are always kept, and the listed brands are added with
                // IN.
                if (brandIDs.Count > 0)
                {
                    sbQuery.Append("AND (LIM.BrandID = 0 OR LIM.BrandID IS NULL ");
                    // Brand 0 is already covered by the first term, so one 0 is removed from the
                    // caller's own list. This changes the list the caller passed in. For example,
                    // {0, 5, 7} yields "(LIM.BrandID = 0 OR LIM.BrandID IS NULL  OR LIM.BrandID IN
                    // (5, 7))", while {0} alone yields no IN clause.
                    if (brandIDs.Contains(0))
                    {
                        brandIDs.Remove(0);
                    }
                    if (brandIDs.Count > 0) {
                        sbQuery.Append(" OR LIM.BrandID IN (");
                        for (int i = 0; i < brandIDs.Count; i++)
                        {
                            if (i > 0)
                            {
                                sbQuery.Append(", ");
                            }
                            sbQuery.Append(brandIDs[i].ToString());
                        }
                        sbQuery.Append(")");
                    }
                    sbQuery.AppendLine(") ");
                }

                // With territories given, only clients whose SalesTerritoryID is in the list
                // match. Clients with a NULL territory are then excluded, because NULL never
                // satisfies IN.
                if(salesTerritories.Count > 0)
                {
                    sbQuery.Append("AND C.SalesTerritoryID IN (");
                    for (int i = 0; i < salesTerritories.Count; i++)
                    {
                        if (i > 0)
                        {
                            sbQuery.Append(", ");
                        }
                        sbQuery.Append(salesTerritories[i].ToString());
                    }
                    sbQuery.AppendLine(") ");
                }

                // The order is fixed in SQL; this method takes no sort option.
                sbQuery.AppendLine("ORDER BY Quotes.QuoteNumber, LIM.LineNumber, LI.LineNumber ");


                using (SqlCommand cmCOMMERCIAL = new SqlCommand(sbQuery.ToString(), cnCOMMERCIAL))
                {
                    // Binding the parameter to CustomProcess limits the query to custom-process
                    // tasks, the counterpart of the exclusion in GetQuoteTasksForUser.
                    cmCOMMERCIAL.Parameters.AddWithValue("@TaskType", TaskTypes.CustomProcess);
                    cmCOMMERCIAL.CommandType = CommandType.Text;
                    cmCOMMERCIAL.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader drCOMMERCIAL = cmCOMMERCIAL.ExecuteReader())
                    {
                        while (drCOMMERCIAL.Read())
                        {
                            QuoteTask qtTask = new QuoteTask();

                            qtTask.Instance = (int)drCOMMERCIAL["ID"];
                            qtTask.TaskID = (int)drCOMMERCIAL["TaskID"];
                            qtTask.Name = (string)drCOMMERCIAL["Name"];
                            qtTask.Type = (TaskTypes)System.Convert.ToInt32(drCOMMERCIAL["Type"]);
                            if (drCOMMERCIAL["Description"] == System.DBNull.Value)
                            {
                                qtTask.Description = "";
                            }
                            else
                            {
                                qtTask.Description = (string)drCOMMERCIAL["Description"];
                            }
                            if (drCOMMERCIAL["Message"] == System.DBNull.Value)
                            {
                                qtTask.Message = "";
                            }
                            else
                            {
                                qtTask.Message = (string)drCOMMERCIAL["Message"];
                            }
                            qtTask.QuoteID = (Guid)drCOMMERCIAL["QuoteID"];
                            qtTask.GroupID = (int)drCOMMERCIAL["WorkflowGroupID"];
                            qtTask.Step = (int)drCOMMERCIAL["WorkflowStep"];
                            qtTask.StartDay = (int)drCOMMERCIAL["StartDay"];
                            qtTask.Length = (int)drCOMMERCIAL["Length"];
                            qtTask.BufferDays = (int)drCOMMERCIAL["BufferDays"];
                            qtTask.Row = (int)drCOMMERCIAL["Row"];
                            if (drCOMMERCIAL["StartDate"] != System.DBNull.Value)
                            {
                                qtTask.StartDate = (DateTime)drCOMMERCIAL["StartDate"];
                            }
                            else
                            {
                                qtTask.StartDate = DateTime.MinValue;
                            }
                            if (drCOMMERCIAL["CompletedDate"] != System.DBNull.Value)
                            {
                                qtTask.CompletedDate = (DateTime)drCOMMERCIAL["CompletedDate"];
                            }
                            else
                            {
                                qtTask.CompletedDate = DateTime.MinValue;
                            }
                            qtTask.Notes = (string)drCOMMERCIAL["Notes"];
                            qtTask.Required = (bool)drCOMMERCIAL["Required"];
                            qtTask.Status = (QuoteTaskStatuses)System.Convert.ToInt32(drCOMMERCIAL["Status"]);
                            qtTask.PercentComplete = (float)(int)drCOMMERCIAL["PercentComplete"];
                            qtTask.IsAdHoc = (bool)drCOMMERCIAL["IsAdHoc"];
                            qtTask.IsSilentProcess = ((drCOMMERCIAL["IsSilentProcess"] != System.DBNull.Value) && ((bool)drCOMMERCIAL["IsSilentProcess"]));
                            qtTask.Priority = (QuoteTaskPriorities)System.Convert.ToInt32(drCOMMERCIAL["Priority"]);
                            qtTask.QuoteNumber = (string)drCOMMERCIAL["QuoteNumber"];
                            qtTask.UnavailableDays = (int)drCOMMERCIAL["UnavailableDays"];
                            if (drCOMMERCIAL["LineItemID"] == System.DBNull.Value)
                            {
                                qtTask.LineItemID = Guid.Empty;
                            }
                            else
                            {
                                qtTask.LineItemID = (Guid)drCOMMERCIAL["LineItemID"];
                            }
                            if (drCOMMERCIAL["EmailGroup"] != System.DBNull.Value)
                            {
                                qtTask.EmailGroup = (bool)drCOMMERCIAL["EmailGroup"];
                            }
                            //additional fields
                            qtTask.ClientName = (string)drCOMMERCIAL["ClientName"];
                            // The brand comes from a left join, so a line item without a brand
                            // gets an empty string.
                            if (drCOMMERCIAL["DisplayName"] == System.DBNull.Value)
                            {
                                qtTask.Brand = string.Empty;
                            }
                            else
                            {
                                qtTask.Brand = (string)drCOMMERCIAL["DisplayName"];
                            }
                            if (drCOMMERCIAL["Territory"] == System.DBNull.Value)
                            {
                                qtTask.Territory = string.Empty;
                            }
                            else
                            {
                                qtTask.Territory = (string)drCOMMERCIAL["Territory"];
                            }

                            // EngineeringDate becomes SubmissionDate and
                            // FirstSentToEngineeringDate becomes OriginalSubmissionDate. Either is
                            // left unset when NULL.
                            if (drCOMMERCIAL["EngineeringDate"] != System.DBNull.Value)
                            {
                                qtTask.SubmissionDate = (DateTime)drCOMMERCIAL["EngineeringDate"];
                            }
                            if (drCOMMERCIAL["FirstSentToEngineeringDate"] != System.DBNull.Value)
                            {
                                qtTask.OriginalSubmissionDate = (DateTime)drCOMMERCIAL["FirstSentToEngineeringDate"];
                            }
                            if (drCOMMERCIAL["SpecialOrderChangesDocumentComp"] != System.DBNull.Value)
                            {
                                // The stored document is compressed bytes; it is passed through
                                // Zip.UnZipData and the result is kept as the task's comments.
                                qtTask.Comments = Zip.UnZipData((byte[])drCOMMERCIAL["SpecialOrderChangesDocumentComp"]);
                            }

                            if (drCOMMERCIAL["QuoteName"] != DBNull.Value)
                            {
                                qtTask.QuoteName = System.Convert.ToString(drCOMMERCIAL["QuoteName"]);
                            }


                            if (drCOMMERCIAL["ProjectName"] != DBNull.Value)
                            {
                                qtTask.ProjectName = System.Convert.ToString(drCOMMERCIAL["ProjectName"]);
                            }

                            qtData.Add(qtTask);
                        }
                    }
                }
            }
            return qtData;
        }
        #endregion

        #region GetCustomProcessTasksForUser

        /// <summary>
        /// Returns the custom-process task templates visible to the given groups, ordered by
        /// following the workflow's task links from a root task. The query result supplies the
        /// tasks, and a second load of the whole workflow supplies the link structure.
        /// </summary>
        public override WorkflowTaskList GetCustomProcessTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs)
        {
            string strSQLQuery = null;
            // Ends up as the WorkflowID of the last row read. It stays 0 when no row matches, and
            // only that single workflow's links are used for ordering.
            int workflowID = 0;
            WorkflowTaskList wfData = new WorkflowTaskList();
            WorkflowTaskList wfResult = new WorkflowTaskList();

            using (SqlConnection cnCOMMERCIAL = new SqlConnection())
            {
                cnCOMMERCIAL.ConnectionString = sDataBaseLocation;
                cnCOMMERCIAL.Open();

                strSQLQuery = "SELECT WorkflowTasks.*, Tasks.* FROM WorkflowTasks ";
                strSQLQuery += "JOIN Tasks WITH (NOLOCK) ON Tasks.TaskID = WorkflowTasks.TaskID ";
                strSQLQuery += "WHERE Tasks.Type = @TaskType ";
                // Group 0 is always included; each ID in groupIDs adds another OR term inside the
                // parentheses.
                strSQLQuery += "AND (WorkflowTasks.WorkflowGroupID = '0' ";
                foreach (int iGroupID in groupIDs)
                {
                    strSQLQuery += "OR WorkflowTasks.WorkflowGroupID = '" + iGroupID.ToString() + "' ";
                }
                strSQLQuery += ") ";
                using (SqlCommand cmCOMMERCIAL = new SqlCommand(strSQLQuery, cnCOMMERCIAL))
                {
                    cmCOMMERCIAL.Parameters.AddWithValue("@TaskType", TaskTypes.CustomProcess);
                    cmCOMMERCIAL.CommandType = CommandType.Text;
                    cmCOMMERCIAL.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader drCOMMERCIAL = cmCOMMERCIAL.ExecuteReader())
                    {
                        while (drCOMMERCIAL.Read())
                        {
                            WorkflowTask wftTask = new WorkflowTask();

                            wftTask.TaskID = (int)drCOMMERCIAL["TaskID"];
                            wftTask.WorkflowID = (int)drCOMMERCIAL["WorkflowID"];
                            wftTask.Name = (string)drCOMMERCIAL["Name"];
                            wftTask.Type = (TaskTypes)System.Convert.ToInt32(drCOMMERCIAL["Type"]);
                            if (drCOMMERCIAL["Description"] == System.DBNull.Value)
                            {
                                wftTask.Description = "";
                            }
                            else
                            {
                                wftTask.Description = (string)drCOMMERCIAL["Description"];
                            }
                            if (drCOMMERCIAL["Message"] == System.DBNull.Value)
                            {
                                wftTask.Message = "";
                            }
                            else
                            {
                                wftTask.Message = (string)drCOMMERCIAL["Message"];
                            }
                            wftTask.GroupID = (int)drCOMMERCIAL["WorkflowGroupID"];
                            wftTask.Step = (int)drCOMMERCIAL["WorkflowStep"];
                            wftTask.StartDay = (int)drCOMMERCIAL["StartDay"];
                            wftTask.Length = (int)drCOMMERCIAL["Length"];
                            wftTask.BufferDays = (int)drCOMMERCIAL["BufferDays"];
                            wftTask.Row = (int)drCOMMERCIAL["Row"];
                            wftTask.Notes = (string)drCOMMERCIAL["Notes"];
                            wftTask.Required = (bool)drCOMMERCIAL["Required"];
                            if (drCOMMERCIAL["EmailGroup"] != System.DBNull.Value)
                            {
                                wftTask.EmailGroup = (bool)drCOMMERCIAL["EmailGroup"];
                            }
                            // wfData holds only custom-process tasks for the allowed groups and is
                            // used below as a lookup by TaskID.
                            wfData.Add(wftTask);
                            workflowID = wftTask.WorkflowID;
                        }
                    }
                }
                // Loads every task of the workflow, not only custom-process ones, so the link
                // chain can pass through other task types.
                WorkflowTaskList wftTasks = GetWorkflowTasksForWorkflow(workflowID, cnCOMMERCIAL);
                foreach (WorkflowLink wflLink in GetLinksForWorkflow(workflowID, cnCOMMERCIAL))
                {
                    // A link is recorded only when both its parent and child are among the loaded
                    // tasks. The indexer is used with a task ID, and its result is checked for
                    // null before use.
                    if((wftTasks[wflLink.ParentID] != null) && (wftTasks[wflLink.ChildID] != null))
                    {
                        wftTasks[wflLink.ParentID].ChildTasks.Add(wflLink.ChildID);
                        wftTasks[wflLink.ChildID].ParentTasks.Add(wflLink.ParentID);
                    }
                }
                WorkflowTask wfTask = null;
                WorkflowTask wfOriginalTask = null;
                //Find the root node of our tree
                foreach (WorkflowTask task in wftTasks)
                {
                    if (task.ParentTasks.Count == 0)
                    {
                        wfTask = task;
                        break;
                    }
                }
                // Walks down the chain by always taking the first child, so tasks reachable only
                // through other children are not visited. At each task, the matching entry from
                // wfData, if present, is appended, which keeps only the custom-process tasks in
                // chain order. For example, chain A, B, C with only B and C in wfData returns [B,
                // C].
                while (wfTask != null)
                {
                    wfOriginalTask = wfData[wfTask.TaskID];
                    if (wfOriginalTask != null)
                    {
                        wfResult.Add(wfOriginalTask);
                    }
                    if (wfTask.ChildTasks.Count > 0)
                    {
                        wfTask = wftTasks[wfTask.ChildTasks[0]];
                    }
                    else
                    {
                        wfTask = null;
                    }
                }
            }
            // Empty when the query matched no tasks or the workflow has no task without a parent.
            return wfResult;
        }

        #endregion

    }
}
