/*
 * Reads and writes quote workflow statuses, workflow group statuses, dealer vendor PO data and
 * workflow definitions in SQL Server through ADO.NET commands and readers. Public methods mostly
 * open their own connection from sDataBaseLocation, while private helpers run on a connection the
 * caller has already opened. GetAllWorkflows reads workflow header rows first, then fills each
 * workflow's steps, tasks, task links and associations, and links tasks to each other by ID.
 * SaveWorkflow writes the header through a stored procedure and takes the returned ID. It then
 * rewrites each child table by deleting that workflow's rows and inserting the in-memory
 * collection through a data adapter and command builder.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.DealerVendor;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Inserts one WorkflowGroupToWorkflowStatuses row per status in wsl, each pairing groupID
        /// with that status's StatusID. It only adds rows and leaves rows already stored for
        /// groupID in place, so whether a repeat pair is rejected depends on the table's keys. With
        /// an empty wsl the table has no added rows and Update sends nothing. pplusConn must
        /// already be open.
        /// </summary>
        private void SaveWorkflowGroupStatuses(WorkflowStatusList wsl, SqlConnection pplusConn, int groupID)
        {
            DataSet rdsWorkflowGroup = new DataSet();

            // The 1=0 filter returns no rows but still returns the column schema, so Fill builds
            // an empty table with the right columns for new rows.
            SqlCommand pplusCmd2 = new SqlCommand("select * from WorkflowGroupToWorkflowStatuses where 1=0", pplusConn);
            pplusCmd2.CommandType = CommandType.Text;

            SqlDataAdapter pplusDapt2 = new SqlDataAdapter(pplusCmd2);
            // AddWithKey also loads key and column constraint info into the DataTable when it is
            // filled.
            pplusDapt2.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            // The builder attaches to the adapter and generates the INSERT that Update runs for
            // each added row. It is never referenced again, but it has to exist for Update to
            // work.
            SqlCommandBuilder pplusCb = new SqlCommandBuilder(pplusDapt2);
            pplusDapt2.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            pplusDapt2.Fill(rdsWorkflowGroup, "WorkflowGroupToWorkflowStatuses");

            foreach (WorkflowStatus wg in wsl)
            {
                // Tables[0] is the single table Fill created under the name
                // WorkflowGroupToWorkflowStatuses.
                DataRow cr = rdsWorkflowGroup.Tables[0].NewRow();
                cr["WorkflowID"] = groupID;
                cr["WorkflowStatusID"] = wg.StatusID;
                rdsWorkflowGroup.Tables[0].Rows.Add(cr);

            }
            // Update sends one INSERT per added row over pplusConn. A constraint violation throws,
            // and the rows already sent stay written.
            pplusDapt2.Update(rdsWorkflowGroup, "WorkflowGroupToWorkflowStatuses");
        }
        /// <summary>
        /// Runs the DeleteWorkflowGroupStatuses stored procedure with no parameters, so the stored
        /// procedure alone decides which rows go. The connection must already be open.
        /// </summary>
        private void DeleteWorkflowGroupStatuses(SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DeleteWorkflowGroupStatuses",  pplusConn);
            pplusCmd.CommandType = CommandType.StoredProcedure;
            pplusCmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Appends one WorkflowStatus per row returned by LoadWorkflowGroupStatuses for groupID.
        /// wsl is not cleared first. Columns are read by position: 0 is the ID, 1 the name, 2 the
        /// type and 3 the order. A NULL in column 0 or 1 makes GetInt32 or GetString throw.
        /// </summary>
        private void GetWorkflowGroupStatuses(WorkflowStatusList wsl, SqlConnection pplusConn, int groupID)
        {
            SqlCommand pplusCmd = new SqlCommand("LoadWorkflowGroupStatuses", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", groupID);
            pplusCmd.CommandType = CommandType.StoredProcedure;
            SqlDataReader r = pplusCmd.ExecuteReader();

            while (r.Read())
            {
                WorkflowStatus wsg = new WorkflowStatus();

                wsg.StatusID = r.GetInt32(0);
                wsg.StatusName = r.GetString(1).Trim();

                // Type and order are parsed from their text form so that NULL or non-integer
                // values are tolerated. DBNull turns into an empty string and fails to parse,
                // which leaves the property at its default. A value of 3 becomes "3" and then 3.
                // On failure TryParse sets parsedValue to 0, but the assignment is skipped.
                int parsedValue = 0;
                if (int.TryParse(r.GetValue(2).ToString(), out parsedValue))
                {
                    wsg.StatusType = parsedValue;
                }
                
                if (int.TryParse(r.GetValue(3).ToString(), out parsedValue))
                {
                    wsg.StatusOrder = parsedValue;
                }

                wsl.Add(wsg);
            }
            // The reader must be closed before another command can run on this shared connection.
            r.Close();
        }

        #region WorkFlowStatus 

        /// <summary>
        /// update the workflow status of quote
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="WorkflowStatus"></param>
        public override bool UpdateQuoteWorkflowStatus(Guid QuoteID, int WorkflowStatus, bool AddHistory, bool isUndo)
        {
            // Sets the quote's workflow status, can add a history note naming the new status, and
            // then records the quote's last update time. All of this runs on one connection opened
            // here. Failures come back as exceptions, because the method has no other return path
            // than true.
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand pplusCmd = new SqlCommand("UpdateQuoteWorkflowStatus", pplusConn))
                {
                    // The status is handed to CreateParams as TinyInt here, while
                    // GetWorkflowStatusName passes the same ID as Int.
                    CreateParams(pplusCmd, "@WorkflowStatus", SqlDbType.TinyInt, WorkflowStatus);
                    CreateParams(pplusCmd, "@QuoteID", SqlDbType.UniqueIdentifier, QuoteID);
                    // A 900-second timeout, which is 15 minutes, well above the ADO.NET default of
                    // 30 seconds.
                    pplusCmd.CommandTimeout = 900;
                    pplusCmd.CommandType = CommandType.StoredProcedure;
                    pplusCmd.ExecuteNonQuery();
                }

                // The name is looked up after the update on the same open connection, whether or
                // not AddHistory is set. An unknown status ID yields an empty name, so the note
                // would end right after the colon.
                string statusName = GetWorkflowStatusName(WorkflowStatus, pplusConn);

                //save it to the history note
                if (AddHistory)
                {
                    HistoryEntry he = new HistoryEntry();
                    he.ID = Guid.NewGuid();
                    he.QuoteID = QuoteID;
                    he.HistoryAction = HistoryAction.Update;
                    // isUndo only changes the wording of the note. The status write above is the
                    // same in both cases.
                    if (!isUndo)
                    {
                        he.Note = "Quote workflow status changed to: " + statusName;
                    }
                    else
                    {
                        he.Note = "Quote workflow status reverted to: " + statusName;
                    }
                    // Passing the open connection means the history entry is written through the
                    // connection already in use.
                    SaveQuoteHistory(he, pplusConn, DateTime.MinValue);
                }
                // Runs on every call, even when AddHistory is false, and tags the update with this
                // method's name.
                SetLastUpdateTime(QuoteID, GetServerTime(), "UpdateQuoteWorkflowStatus");
            }
            return true;
        }

        /// <summary>
        /// Returns the trimmed name from the GetWorkflowStatusName procedure. The loop keeps the
        /// last row read. If there are no rows the result stays "", and a NULL name makes GetString
        /// throw. The caller's connection must be open and have no other open reader.
        /// </summary>
        private string GetWorkflowStatusName(int ID, SqlConnection pplusConn)
        {
            string res = "";
            SqlCommand pplusCmd = new SqlCommand("GetWorkflowStatusName", pplusConn);
            CreateParams(pplusCmd, "@StatusID", SqlDbType.Int, ID);
            pplusCmd.CommandTimeout = 900;
            pplusCmd.CommandType = CommandType.StoredProcedure;
            SqlDataReader r = pplusCmd.ExecuteReader();
            while (r.Read())
            {
                res = r.GetString(0).Trim();
            }
            r.Close();
            return res;
        }
        
        /// <summary>
        /// Appends one WorkflowInfo per row returned by LoadWorkflowInfo. StatusIDs is passed
        /// unchanged as a single string, and its format is whatever the stored procedure expects.
        /// wfi is passed by ref, but here it is only added to, never replaced or cleared.
        /// </summary>
        public override void LoadWorkflowInfo(ref WorkflowInfoList wfi, string StatusIDs)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand pplusCmd = new SqlCommand("LoadWorkflowInfo", pplusConn))
                {
                    pplusCmd.Parameters.AddWithValue("@status", StatusIDs);
                    pplusCmd.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader r = pplusCmd.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            WorkflowInfo workflowInfo = new WorkflowInfo();
                            workflowInfo.QuoteID = r.GetGuid(0);
                            workflowInfo.QuoteNumber = r.GetString(1).Trim();
                            // Convert.ToInt32 accepts any numeric column type here, such as
                            // tinyint or smallint, where GetInt32 would need a true int.
                            workflowInfo.WorkflowStatus = Convert.ToInt32(r.GetValue(2));
                            // Columns 3 to 5 may be NULL. In that case the matching property keeps
                            // whatever value the new WorkflowInfo gave it.
                            if (!r.IsDBNull(3))
                            {
                                workflowInfo.LastChangedDate = r.GetDateTime(3);
                            }
                            if (!r.IsDBNull(4))
                            {
                                workflowInfo.ClientName = r.GetString(4).Trim();
                            }
                            if (!r.IsDBNull(5))
                            {
                                workflowInfo.ClientIntID = r.GetString(5).Trim();
                            }
                            wfi.Add(workflowInfo);
                        }
                        r.Close();
                        pplusConn.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the count from GetCountQuotesWithWorkflowStatus. If the procedure returns no
        /// rows the result is 0. If it returns several, the last row's value wins.
        /// </summary>
        public override int CountWorkflowStatusUsedByQuote(int StatusID)
        {
            int count = 0;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand pplusCmd = new SqlCommand("GetCountQuotesWithWorkflowStatus", pplusConn))
                {
                    pplusCmd.Parameters.AddWithValue("@status", StatusID);
                    pplusCmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader r = pplusCmd.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            // Convert copes with the count arriving as int or bigint. It throws if
                            // the value is NULL.
                            count = Convert.ToInt32(r.GetValue(0));
                        }
                    }
                }
            }
            return count;
        }

        /// <summary>
        /// Same pattern as the quote count above, but it asks
        /// GetCountWorkflowGroupsWithWorkflowStatus how many workflow groups use the status.
        /// </summary>
        public override int CountWorkflowStatusUsedByGroup(int StatusID)
        {
            int count = 0;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand pplusCmd = new SqlCommand("GetCountWorkflowGroupsWithWorkflowStatus", pplusConn))
                {
                    pplusCmd.Parameters.AddWithValue("@status", StatusID);
                    pplusCmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader r = pplusCmd.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            count = Convert.ToInt32(r.GetValue(0));
                        }
                    }
                }
            }
            return count;
        }

        /// <summary>
        /// Removes the group-to-status links for StatusID through a stored procedure, on a
        /// connection opened and disposed here.
        /// </summary>
        public override void DeleteFromWorkflowGroupToWorkflowStatuses(int StatusID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                using (SqlCommand pplusCmd = new SqlCommand("DeleteFromWorkflowGroupToWorkflowStatuses", pplusConn))
                {
                    pplusCmd.Parameters.AddWithValue("@status", StatusID);
                    pplusCmd.CommandType = CommandType.StoredProcedure;
                    pplusCmd.ExecuteNonQuery();
                }
            }
        }
        #endregion
        #region Vendor PO Tracking

        public override void GetDealerVendorPOData(
                            bool GeneratePOs,
                            Guid QuoteID,
                            ref DealerVendorPOList DealerPOs)
        {
            // A null connection tells the full overload to open and close its own connection.
            GetDealerVendorPOData(GeneratePOs, QuoteID, ref DealerPOs, null);
        }

        /// <summary>
        /// This method loads Dealer Vendors info for the Dealer Vendor PO Tracking by date page
        /// </summary>
        public override void GetDealerVendorPOData(
                            bool GeneratePOs,
                            Guid QuoteID,
                            ref DealerVendorPOList DealerPOs,
                            SqlConnection pplusConn)
        {
            // Joins the IDs of the incoming list into one comma-separated string. For IDs 4, 7 and
            // 9 the loop builds "4,7,9," and the trim below gives "4,7,9". An empty list leaves
            // "", and the trim is skipped because the length is 0.
            string DealerVendorIDs = "";
            bool IsLocal = false;
            foreach (DealerVendorPO dvpo in DealerPOs)
            {
                DealerVendorIDs += dvpo.ID.ToString() + ",";
            }
            if (DealerVendorIDs.Length > 0)
            {
                DealerVendorIDs = DealerVendorIDs.Substring(0, DealerVendorIDs.Length - 1);
            }

            try
            {
                // A connection supplied by the caller is used as given and must already be open.
                // IsLocal records that this method opened the connection, so the finally block
                // closes only that one.
                if (pplusConn == null)
                {
                    pplusConn = new SqlConnection();
                    pplusConn.ConnectionString = sDataBaseLocation;
                    pplusConn.Open();
                    IsLocal = true;
                }
                SqlCommand cmd = new SqlCommand("GetDealerVendorPOData", pplusConn);
                cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                cmd.Parameters.AddWithValue("@DealerVendorIDs", DealerVendorIDs);
                cmd.Parameters.AddWithValue("@GeneratePOs", GeneratePOs);
                cmd.CommandType = CommandType.StoredProcedure;
                // The list is cleared only after its IDs were read into DealerVendorIDs, and it is
                // then refilled with the result. Because this happens before ExecuteReader, a
                // failing query leaves the caller with an empty list.
                DealerPOs.Clear();
                SqlDataReader rdr = cmd.ExecuteReader();
                DealerVendorPO dvpo;
                while (rdr.Read())
                {
                    dvpo = new DealerVendorPO();
                    // Column 1 is skipped. The ID, PO number and PO ID must be non-NULL ints, or
                    // the reads throw.
                    dvpo.ID = rdr.GetInt32(0);
                    dvpo.PONumber = rdr.GetInt32(2);
                    dvpo.POID = rdr.GetInt32(3);
                    // Convert lets the status column be any numeric type.
                    dvpo.POStatus = Convert.ToInt32(rdr[4]);
                    DealerPOs.Add(dvpo);
                }
                rdr.Close();

            }
            catch
            {
                throw;
            }
            finally
            {
                // Only a connection opened by this method is closed. A connection from the caller
                // stays open for its further use.
                if (IsLocal)
                {
                    pplusConn.Close();
                }
            }
        }

        #endregion

        #region Workflow

        /// <summary>
        /// Builds the full list of workflows that match the custom-process flag. Header rows are
        /// read first, then each workflow's children are loaded on the same connection, its task
        /// graph is linked, and its parent name is filled in.
        /// </summary>
        public override WorkflowList GetAllWorkflows(bool bCustomProcess)
        {
            WorkflowList workflows = new WorkflowList();

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                // ISNULL maps a NULL flag to 0. A request for non-custom workflows therefore also
                // returns rows where IsCustomProcessWF is NULL.
                using (SqlCommand pplusCmd = new SqlCommand("SELECT * FROM Workflows WHERE ISNULL(IsCustomProcessWF, 0)=@IsCustomProcessWF", pplusConn))
                {
                    pplusCmd.Parameters.AddWithValue("@IsCustomProcessWF", bCustomProcess);
                    pplusCmd.CommandType = CommandType.Text;
                    pplusCmd.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader r = pplusCmd.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            Workflow wf = new Workflow();

                            wf.WorkflowID = (int)r["WorkflowID"];
                            wf.Name = (string)r["Name"];
                            // A NULL ParentID becomes 0, and the lookup below treats 0 as having
                            // no parent.
                            if (r["ParentID"] != DBNull.Value)
                            {
                                wf.ParentID = (int)r["ParentID"];
                            }
                            else
                            {
                                wf.ParentID = 0;
                            }

                            wf.NumberOfDays = (int)r["numDays"];

                            if (r["EmailSubmitter"] == DBNull.Value)
                            {
                                wf.EmailSubmitter = false;
                            }
                            else
                            {
                                wf.EmailSubmitter = (bool)r["EmailSubmitter"];
                            }

                            if (r["IsCustomProcessWF"] == DBNull.Value)
                            {
                                wf.IsCustomProcessWF = false;
                            }
                            else
                            {
                                wf.IsCustomProcessWF = (bool)r["IsCustomProcessWF"];
                            }

                            workflows.Add(wf);
                        }
                    }
                }
                

                // Child queries run only after the header reader is disposed, because a connection
                // without MARS allows only one open reader at a time.
                foreach (Workflow wf in workflows)
                {
                    wf.Steps = GetStepsForWorkflow(wf.WorkflowID, pplusConn);
                    wf.Tasks = GetWorkflowTasksForWorkflow(wf.WorkflowID, pplusConn);
                    wf.TaskLinks = GetLinksForWorkflow(wf.WorkflowID, pplusConn);
                    GetAssociationsForWorkflow(wf, pplusConn);

                    // Collects the distinct positive group IDs used by the workflow's tasks. Tasks
                    // with groups 2, 2, 0 and 5 add 2 and 5, since the repeat 2 and the 0 are
                    // skipped.
                    foreach (WorkflowTask task in wf.Tasks)
                    {
                        if (!wf.GroupIDs.Contains(task.GroupID) && task.GroupID > 0)
                        {
                            wf.GroupIDs.Add(task.GroupID);
                        }
                    }
                    foreach (WorkflowLink link in wf.TaskLinks)
                    {
                        // A link is wired only when both of its task IDs resolve to non-null tasks
                        // through the list's indexer. The parent then records the child's ID in
                        // ChildTasks, and the child records the parent's ID in ParentTasks.
                        if (wf.Tasks[link.ParentID] != null && wf.Tasks[link.ChildID] != null)
                        {
                            wf.Tasks[link.ParentID].ChildTasks.Add(link.ChildID);
                            wf.Tasks[link.ChildID].ParentTasks.Add(link.ParentID);
                        }
                    }
                    // The parent is looked up only among the workflows this query returned. When
                    // the lookup gives null, ParentName is left unset.
                    if (wf.ParentID > 0)
                    {
                        Workflow parentWf = workflows[wf.ParentID];
                        if (parentWf != null)
                        {
                            wf.ParentName = parentWf.Name;
                        }
                    }
                }
            }
            return workflows;
        }

        /// <summary>
        /// Returns the workflow's steps in WorkflowStepID order, read on the caller's open
        /// connection. The reader is closed before returning, so the caller can run its next
        /// command on the same connection.
        /// </summary>
        private WorkflowStepList GetStepsForWorkflow (int workflowID, SqlConnection pplusConn)
        {
            WorkflowStepList steps = new WorkflowStepList();

            SqlCommand pplusCmd = null;
            pplusCmd = new SqlCommand("SELECT * from WorkflowSteps WHERE WorkflowID = @WorkflowID ORDER BY WorkflowStepID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", workflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            SqlDataReader r;
            r = pplusCmd.ExecuteReader();

            int tempStartDay = 0;
            int tempEndDay = 0;

            while (r.Read())
            {
                WorkflowStep step = new WorkflowStep();
                // Each step starts where the previous one ended, so StartDay is the running total
                // of NumDays in reader order. With NumDays 3, 5 and 2, the steps start on days 0,
                // 3 and 8. Rows come back ordered by WorkflowStepID, which holds the step's
                // Order.
                step.Order = (int)r["WorkflowStepID"];
                step.Name = (string)r["Name"];
                step.NumDays = (int)r["NumDays"];

                step.StartDay = tempStartDay;
                tempEndDay = tempStartDay + step.NumDays;
                tempStartDay = tempEndDay;

                steps.Add(step);
            }
            r.Close();
            return steps;
        }

        /// <summary>
        /// Builds one WorkflowTask per WorkflowTasks row for the workflow. Every column is read
        /// with a direct cast, so a NULL in any of them, Notes included, throws
        /// InvalidCastException.
        /// </summary>
        private WorkflowTaskList GetWorkflowTasksForWorkflow(int workflowID, SqlConnection pplusConn)
        {
            WorkflowTaskList wfTasks = new WorkflowTaskList();

            SqlCommand pplusCmd = null;
            pplusCmd = new SqlCommand("SELECT * from WorkflowTasks WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", workflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            SqlDataReader r;
            r = pplusCmd.ExecuteReader();
            
            while (r.Read())
            {
                // GetTask opens a separate connection. Its query can therefore run while this
                // reader is still open on pplusConn.
                Task task = GetTask((int)r["TaskID"]);
                WorkflowTask wfTask = new WorkflowTask(task);
                wfTask.WorkflowID = workflowID;
                wfTask.GroupID = (int)r["WorkflowGroupID"];
                wfTask.Step = (int)r["WorkflowStep"];
                wfTask.StartDay = (int)r["StartDay"];
                wfTask.Length = (int)r["Length"];
                wfTask.BufferDays = (int)r["BufferDays"];
                wfTask.Row = (int)r["Row"];
                wfTask.Notes = (string)r["Notes"];
                wfTask.Required = (bool)r["Required"];

                wfTasks.Add(wfTask);
            }
            r.Close();
            return wfTasks;
        }

        /// <summary>
        /// Reads the task-to-task links for the workflow. ParentTaskID and ChildTaskID hold task
        /// IDs, which GetAllWorkflows later resolves against the task list.
        /// </summary>
        private WorkflowLinkList GetLinksForWorkflow(int workflowID, SqlConnection pplusConn)
        {
            WorkflowLinkList links = new WorkflowLinkList();

            SqlCommand pplusCmd = null;
            pplusCmd = new SqlCommand("SELECT * from WorkflowTasksToWorkflowTasks WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", workflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            SqlDataReader r;
            r = pplusCmd.ExecuteReader();
            
            while (r.Read())
            {
                WorkflowLink wfl = new WorkflowLink();
                wfl.ParentID = (int)r["ParentTaskID"];
                wfl.ChildID = (int)r["ChildTaskID"];
                // Convert lets Type be stored as any integer column type before it is cast to the
                // enum.
                wfl.Type = (WorkflowLinkTypes)Convert.ToInt32(r["Type"]);
                if (r["SameDayAllowed"] == DBNull.Value)
                {
                    wfl.SameDayAllowed = false;
                }
                else
                {
                    wfl.SameDayAllowed = Convert.ToBoolean(r["SameDayAllowed"]);
                }
                
                links.Add(wfl);
            }
            r.Close();
            return links;
        }

        /// <summary>
        /// Each WorkflowAssociations row is one combination of order type, business segment and
        /// client. Those values are folded into three separate distinct lists on the workflow. Rows
        /// (1, 0, G) and (2, 0, G) give OrderTypes [1, 2], BusinessSegments [0] and Clients [G],
        /// and they set BusinessSegmentDefault.
        /// </summary>
        private void GetAssociationsForWorkflow(Workflow oWorkflow, SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = null;
            pplusCmd = new SqlCommand("SELECT * from WorkflowAssociations WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            SqlDataReader r;
            r = pplusCmd.ExecuteReader();

            while (r.Read())
            {
                int OrderType = Convert.ToInt32(r["OrderType"]);
                int BusinessSegment = (int)r["BusinessSegment"];
                Guid Client = (Guid)r["Client"];
                if (!oWorkflow.OrderTypes.Contains(OrderType))
                {
                    oWorkflow.OrderTypes.Add(OrderType);
                }
                if (!oWorkflow.BusinessSegments.Contains(BusinessSegment))
                {
                    oWorkflow.BusinessSegments.Add(BusinessSegment);
                }
                if (!oWorkflow.Clients.Contains(Client))
                {
                    oWorkflow.Clients.Add(Client);
                }
                // 0 for the order type or segment, and Guid.Empty for the client, each set the
                // matching Default flag.
                if (OrderType == 0)
                {
                    oWorkflow.OrderTypeDefault = true;
                }
                if (BusinessSegment == 0)
                {
                    oWorkflow.BusinessSegmentDefault = true;
                }
                if (Client.Equals(Guid.Empty))
                {
                    oWorkflow.ClientDefault = true;
                }
            }
            r.Close();
        }

        /// <summary>
        /// Loads one Task by ID on its own connection. If there is no matching row, the new Task
        /// comes back with none of its fields set here. Nullable columns fall back to false, "" or
        /// 0. EmailOnStatus falls back to Incomplete.
        /// </summary>
        private Task GetTask(int taskID)
        {
            Task oTask = new Task();

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand pplusCmd = new SqlCommand("SELECT * from Tasks WHERE TaskID = @TaskID", pplusConn))
                {
                    pplusCmd.Parameters.AddWithValue("@TaskID", taskID);
                    pplusCmd.CommandType = CommandType.Text;
                    pplusCmd.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader r = pplusCmd.ExecuteReader())
                    {
                        if (r.Read())
                        {
                            oTask.TaskID = (int)r["TaskID"];
                            oTask.Name = (string)r["Name"];
                            oTask.Type = (TaskTypes)Convert.ToInt32(r["Type"]);
                            if (r["JustForOneQuote"] == DBNull.Value)
                            {
                                oTask.JustForOneQuote = false;
                            }
                            else
                            {
                                oTask.JustForOneQuote = (bool)r["JustForOneQuote"];
                            }

                            if (r["Description"] == DBNull.Value)
                            {
                                oTask.Description = "";
                            }
                            else
                            {
                                oTask.Description = (string)r["Description"];
                            }

                            if (r["Message"] == DBNull.Value)
                            {
                                oTask.Message = "";
                            }
                            else
                            {
                                oTask.Message = (string)r["Message"];
                            }

                            if (r["EmailGroup"] == DBNull.Value)
                            {
                                oTask.EmailGroup = false;
                            }
                            else
                            {
                                oTask.EmailGroup = (bool)r["EmailGroup"];
                            }

                            if (r["AppointmentType"] == DBNull.Value)
                            {
                                oTask.AppointmentType = 0;
                            }
                            else
                            {
                                // Convert lets AppointmentType be any numeric column type.
                                oTask.AppointmentType = Convert.ToInt32(r["AppointmentType"]);
                            }

                            if (r["EmailOnStatus"] == DBNull.Value)
                            {
                                oTask.EmailOnStatus = QuoteTaskStatuses.Incomplete;       //if nothing is set then it just alarms when its incomplete
                            }
                            else
                            {
                                oTask.EmailOnStatus = (QuoteTaskStatuses)Convert.ToInt32(r["EmailOnStatus"]);
                            }


                        }
                    }
                }
            }
            return oTask;
        }

        /// <summary>
        /// Saves the workflow header, then rewrites its associations, steps, tasks and links in
        /// that order, all on one connection. The header must go first, because every child save
        /// keys its rows on the WorkflowID it returns.
        /// </summary>
        public override int SaveWorkflow(Workflow oWorkflow)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand pplusCmd = new SqlCommand("SaveWorkflow", pplusConn))
                {
                    pplusCmd.CommandType = CommandType.StoredProcedure;
                    pplusCmd.CommandTimeout = CommandTimeOut;

                    pplusCmd.Parameters.Add("@WorkflowID", SqlDbType.Int);
                    pplusCmd.Parameters["@WorkflowID"].Value = oWorkflow.WorkflowID;

                    pplusCmd.Parameters.Add("@Name", SqlDbType.VarChar);
                    pplusCmd.Parameters["@Name"].Value = oWorkflow.Name;

                    pplusCmd.Parameters.Add("@ParentID", SqlDbType.Int);
                    pplusCmd.Parameters["@ParentID"].Value = oWorkflow.ParentID;

                    pplusCmd.Parameters.Add("@NumDays", SqlDbType.Int);
                    pplusCmd.Parameters["@NumDays"].Value = oWorkflow.NumberOfDays;

                    pplusCmd.Parameters.Add("@EmailSubmitter", SqlDbType.Bit);
                    pplusCmd.Parameters["@EmailSubmitter"].Value = oWorkflow.EmailSubmitter;

                    pplusCmd.Parameters.Add("@IsCustomProcessWF", SqlDbType.Bit);
                    pplusCmd.Parameters["@IsCustomProcessWF"].Value = oWorkflow.IsCustomProcessWF;

                    // The procedure must return an int in its first column. The cast throws if it
                    // returns nothing or another type. The returned ID overwrites
                    // oWorkflow.WorkflowID before any child table is written.
                    oWorkflow.WorkflowID = (int)pplusCmd.ExecuteScalar();
                }
                
                SaveWorkflowAssociations(oWorkflow, pplusConn);
                SaveWorkflowSteps(oWorkflow, pplusConn);
                SaveWorkflowTasks(oWorkflow, pplusConn);
                SaveWorkflowLinks(oWorkflow, pplusConn);
            }

            return oWorkflow.WorkflowID;
        }

        /// <summary>
        /// Replaces the workflow's association rows. After the DELETE, the SELECT returns no rows
        /// and serves only to give Fill the schema. Each save writes the full cross product of the
        /// three lists: 2 order types, 1 segment and 3 clients give 6 rows. If any list is empty,
        /// no rows are written.
        /// </summary>
        private void SaveWorkflowAssociations(Workflow oWorkflow, SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DELETE FROM WorkflowAssociations WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            pplusCmd.ExecuteNonQuery();

            pplusCmd = new SqlCommand("SELECT * from WorkflowAssociations WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;

            SqlDataAdapter pplusDapt = new SqlDataAdapter(pplusCmd);
            SqlCommandBuilder pplusCb = new SqlCommandBuilder(pplusDapt);

            DataSet rds = new DataSet();
            pplusDapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            pplusDapt.Fill(rds, "WorkflowAssociations");
            // Rows.Clear removes rows from the DataTable without marking them deleted. Update
            // therefore sends only INSERTs for the new rows.
            rds.Tables[0].Rows.Clear();
            DataRow dr;

            foreach (int OrderType in oWorkflow.OrderTypes)
            {
                foreach (int BusinessSegment in oWorkflow.BusinessSegments)
                {
                    foreach (Guid Client in oWorkflow.Clients)
                    {
                        dr = rds.Tables[0].NewRow();
                        dr["WorkflowID"] = oWorkflow.WorkflowID;
                        dr["OrderType"] = OrderType;
                        dr["BusinessSegment"] = BusinessSegment;
                        dr["Client"] = Client;

                        rds.Tables[0].Rows.Add(dr);
                    }
                }
            }
            pplusDapt.Update(rds, "WorkflowAssociations");
        }

        /// <summary>
        /// Replaces the workflow's task rows with one row per task in oWorkflow.Tasks. It uses the
        /// same delete, empty fill and insert pattern as the association save.
        /// </summary>
        private void SaveWorkflowTasks(Workflow oWorkflow, SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DELETE FROM WorkflowTasks WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            pplusCmd.ExecuteNonQuery();

            pplusCmd = new SqlCommand("SELECT * from WorkflowTasks WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;

            SqlDataAdapter pplusDapt = new SqlDataAdapter(pplusCmd);
            SqlCommandBuilder pplusCb = new SqlCommandBuilder(pplusDapt);

            DataSet rds = new DataSet();
            pplusDapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            pplusDapt.Fill(rds, "WorkflowTasks");
            rds.Tables[0].Rows.Clear();
            DataRow dr;

            foreach (WorkflowTask task in oWorkflow.Tasks)
            {
                dr = rds.Tables[0].NewRow();
                // The task's own TaskID comes from its Task view. The other columns hold settings
                // for this task's place in the workflow.
                dr["TaskID"] = ((Task)task).TaskID;
                dr["WorkflowID"] = oWorkflow.WorkflowID;
                dr["WorkflowGroupID"] = task.GroupID;
                dr["WorkflowStep"] = task.Step;
                dr["StartDay"] = task.StartDay;
                dr["Length"] = task.Length;
                dr["BufferDays"] = task.BufferDays;
                dr["Row"] = task.Row;
                dr["Notes"] = task.Notes;
                dr["Required"] = task.Required;

                rds.Tables[0].Rows.Add(dr);
            }
            pplusDapt.Update(rds, "WorkflowTasks");
        }

        /// <summary>
        /// Replaces the workflow's step rows with one row per step in oWorkflow.Steps.
        /// </summary>
        private void SaveWorkflowSteps(Workflow oWorkflow, SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DELETE FROM WorkflowSteps WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            pplusCmd.ExecuteNonQuery();

            pplusCmd = new SqlCommand("SELECT * from WorkflowSteps WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;

            SqlDataAdapter pplusDapt = new SqlDataAdapter(pplusCmd);
            SqlCommandBuilder pplusCb = new SqlCommandBuilder(pplusDapt);
            DataSet rds = new DataSet();

            pplusDapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            pplusDapt.Fill(rds, "WorkflowSteps");
            rds.Tables[0].Rows.Clear();
            DataRow dr;

            foreach (WorkflowStep step in oWorkflow.Steps)
            {
                dr = rds.Tables[0].NewRow();

                // Order is stored as WorkflowStepID, the column GetStepsForWorkflow sorts by. That
                // is how the step sequence and the StartDay running totals are rebuilt on load.
                dr["WorkflowStepID"] = step.Order;
                dr["Name"] = step.Name;
                dr["NumDays"] = step.NumDays;
                dr["WorkflowID"] = oWorkflow.WorkflowID;

                rds.Tables[0].Rows.Add(dr);
            }
            pplusDapt.Update(rds, "WorkflowSteps");
        }

        /// <summary>
        /// Replaces the workflow's task links with one row per link in oWorkflow.TaskLinks.
        /// </summary>
        private void SaveWorkflowLinks(Workflow oWorkflow, SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("DELETE FROM WorkflowTasksToWorkflowTasks WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;
            pplusCmd.ExecuteNonQuery();

            pplusCmd = new SqlCommand("SELECT * from WorkflowTasksToWorkflowTasks WHERE WorkflowID = @WorkflowID", pplusConn);
            pplusCmd.Parameters.AddWithValue("@WorkflowID", oWorkflow.WorkflowID);
            pplusCmd.CommandType = CommandType.Text;
            pplusCmd.CommandTimeout = CommandTimeOut;

            SqlDataAdapter pplusDapt = new SqlDataAdapter(pplusCmd);
            SqlCommandBuilder pplusCb = new SqlCommandBuilder(pplusDapt);
            DataSet rds = new DataSet();

            pplusDapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            pplusDapt.Fill(rds, "WorkflowTasksToWorkflowTasks");
            rds.Tables[0].Rows.Clear();
            DataRow dr;

            foreach (WorkflowLink link in oWorkflow.TaskLinks)
            {
                dr = rds.Tables[0].NewRow();

                // Parent and child are stored as task IDs, so they must match TaskID values
                // written by SaveWorkflowTasks for the links to resolve on load.
                dr["ParentTaskID"] = link.ParentID;
                dr["ChildTaskID"] = link.ChildID;
                dr["Type"] = link.Type;
                dr["SameDayAllowed"] = link.SameDayAllowed;
                dr["WorkflowID"] = oWorkflow.WorkflowID;

                rds.Tables[0].Rows.Add(dr);
            }
            pplusDapt.Update(rds, "WorkflowTasksToWorkflowTasks");
        }

        #endregion
    }
}
