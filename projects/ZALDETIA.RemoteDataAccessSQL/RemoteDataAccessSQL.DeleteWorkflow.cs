/*
 * Reads and writes workflow definitions, tasks, workflow groups and per-quote workflow state in a
 * SQL Server database through ADO.NET. Each public method opens its own SqlConnection, from
 * sDataBaseLocation or, for quote saves, from m_sFENMEROConnectionNoEnlist. It runs one or more
 * commands and disposes the connection when its using block ends. FindWorkflow ranks every row of
 * WorkflowAssociations against a quote, picks the best-ranked workflow ID and hands the still-open
 * connection to the private GetWorkflow, which loads the header and then steps, tasks, links and
 * associations on that same connection. The quote save path fills or creates a QuoteWFInfos row,
 * writes tasks, notifications, links, steps and history, and then syncs the quote's queue status.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data.OleDb;
using ZALDETIA.IDataAccess;


using TormeVex;
using WeltaRia;


namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// This class handles all data communication between our projects and SQL.
	/// </summary>
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        public override bool DeleteWorkflow( int iWorkflowID )
		{
            using (SqlConnection pplusConn = new SqlConnection())
			{
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand DeleteOne = new SqlCommand( 
                    "Delete from Workflows WHERE WorkflowID = @WorkflowID " +
                    "Delete from WorkflowSteps WHERE WorkflowID = @WorkflowID " +
                    "Delete from WorkflowTasks WHERE WorkflowID = @WorkflowID " +
                    "Delete from WorkflowTasksToWorkflowTasks WHERE WorkflowID = @WorkflowID " +
                    "Delete from WorkflowAssociations WHERE WorkflowID = @WorkflowID ", pplusConn))
				{
                    DeleteOne.CommandType = CommandType.Text;
                    // CommandTimeOut is the per-command timeout set on every command in this class
                    // except the two count procedures further down.
                    DeleteOne.CommandTimeout = CommandTimeOut;
                    DeleteOne.Parameters.AddWithValue("@WorkflowID", iWorkflowID);
                    DeleteOne.ExecuteNonQuery();
                }
			}

			return true;
		}

        /// <summary>
        /// Returns tasks split by type: with customProcess true, only rows whose Type equals the
        /// CustomProcess enum value; otherwise every other row. The enum's integer value is
        /// concatenated into the SQL text, so the filter compares against the number stored in the
        /// Type column.
        /// </summary>
        public override TaskList GetAllTasks( bool customProcess )
        {
            string strSQL;
            TaskList allTasks = new TaskList();

            using ( SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                if ( customProcess )
                    strSQL = "SELECT * from Tasks WHERE Type=" + ((int)TaskTypes.CustomProcess).ToString();
                else
                    strSQL = "SELECT * from Tasks WHERE NOT Type=" + ((int)TaskTypes.CustomProcess).ToString();

                using ( SqlCommand SelectAllTasks = new SqlCommand(strSQL, pplusConn))
                {
                    SelectAllTasks.CommandType = CommandType.Text;
                    SelectAllTasks.CommandTimeout = CommandTimeOut;
                    using ( SqlDataReader oRecordSet = SelectAllTasks.ExecuteReader() )
                    {
                        while ( oRecordSet.Read())
                        {
                            Task oTask = new Task();
                            // TaskID and Name are cast directly, so they must be non-NULL; DBNull
                            // in either throws InvalidCastException.
                            oTask.TaskID = (int)oRecordSet["TaskID"];
                            oTask.Name = (string)oRecordSet["Name"];
                            // Type is read through Convert.ToInt32 rather than an (int) cast
                            // because SaveTask stores it as TinyInt, which the reader returns as a
                            // boxed byte, and unboxing a byte as int would throw.
                            oTask.Type = (TaskTypes)Convert.ToInt32( oRecordSet["Type"] );

                            // The optional columns from here on map DBNull to defaults: false,
                            // empty string, empty string, false, 0, and Declined for
                            // EmailOnStatus. A task saved with nulls therefore reads back with
                            // these values.
                            if ( oRecordSet["JustForOneQuote"] == System.DBNull.Value )
                                oTask.JustForOneQuote = false;
                            else
                                oTask.JustForOneQuote = (bool)oRecordSet["JustForOneQuote"];

                            if ( oRecordSet["Description"] == System.DBNull.Value )
                                oTask.Description = "";
                            else
                                oTask.Description = (string)oRecordSet["Description"];

                            if ( oRecordSet["Message"] == System.DBNull.Value )
                                oTask.Message = "";
                            else
                                oTask.Message = (string)oRecordSet["Message"];

                            if ( oRecordSet["EmailGroup"] == System.DBNull.Value )
                                oTask.EmailGroup = false;
                            else
                                oTask.EmailGroup = (bool)oRecordSet["EmailGroup"];

                            if ( oRecordSet["AppointmentType"] == System.DBNull.Value )
                                oTask.AppointmentType = 0;
                            else
                                oTask.AppointmentType = Convert.ToInt32( oRecordSet["AppointmentType"] );

                            // SaveTask writes NULL here whenever EmailGroup is false, so such
                            // tasks come back as Declined even if another status was set in
                            // memory.
                            if ( oRecordSet["EmailOnStatus"] != System.DBNull.Value )
                                oTask.EmailOnStatus = (QuoteTaskStatuses)(Convert.ToInt32( oRecordSet["EmailOnStatus"] ));
                            else
                                oTask.EmailOnStatus = QuoteTaskStatuses.Declined;

                            allTasks.Add(oTask);
                        }
                    }
                }
            }

            return allTasks;
        }

        /// <summary>
        /// Sends every Task field to the SaveTask stored procedure, writes the integer it returns
        /// back into oTask.TaskID and returns that same value. Name, Description and Message use
        /// the SqlDbType that DetermineI18NStatus.GetVarCharType picks for this connection string.
        /// </summary>
        public override int SaveTask( Task oTask )
        {
			SqlDbType enumSQLDBType = DetermineI18NStatus.GetVarCharType(sDataBaseLocation);

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand SaveTask = new SqlCommand("SaveTask", pplusConn))
                {
                    SaveTask.CommandType = CommandType.StoredProcedure;
                    SaveTask.CommandTimeout = CommandTimeOut;

                    SaveTask.Parameters.Add("@TaskID", SqlDbType.Int);
                    SaveTask.Parameters["@TaskID"].Value = oTask.TaskID;
                    SaveTask.Parameters.Add("@Name", enumSQLDBType);
                    SaveTask.Parameters["@Name"].Value = oTask.Name;
                    SaveTask.Parameters.Add("@Type", SqlDbType.TinyInt);
                    // The enum value is converted to the TinyInt parameter type, which is why
                    // GetAllTasks reads it back with Convert.ToInt32.
                    SaveTask.Parameters["@Type"].Value = oTask.Type;
                    SaveTask.Parameters.Add("@JustForOneQuote", SqlDbType.Bit);
                    SaveTask.Parameters["@JustForOneQuote"].Value = oTask.JustForOneQuote;
                    SaveTask.Parameters.Add("@Description",  enumSQLDBType);
                    SaveTask.Parameters["@Description"].Value = oTask.Description;
                    SaveTask.Parameters.Add("@Message", enumSQLDBType);
                    SaveTask.Parameters["@Message"].Value = oTask.Message;
                    SaveTask.Parameters.Add("@EmailGroup", SqlDbType.Bit);
                    SaveTask.Parameters["@EmailGroup"].Value = oTask.EmailGroup;
                    SaveTask.Parameters.Add("@ApptType", SqlDbType.Int);

                    // @ApptType carries a value only for Appointment tasks; every other type
                    // stores NULL. Example: a task of type Appointment with AppointmentType 3
                    // saves 3, while the same task with any other Type saves NULL and reloads with
                    // 0.
                    if (oTask.Type == TaskTypes.Appointment)
                    {
                        SaveTask.Parameters["@ApptType"].Value = oTask.AppointmentType;
                    }
                    else
                    {
                        SaveTask.Parameters["@ApptType"].Value = DBNull.Value;
                    }

                    SaveTask.Parameters.Add("@EmailOnStatus", SqlDbType.TinyInt );
                    // @EmailOnStatus is stored only when EmailGroup is true; otherwise NULL is
                    // written and the task reloads with Declined.
                    if ( oTask.EmailGroup )
                    {
                        SaveTask.Parameters["@EmailOnStatus"].Value = oTask.EmailOnStatus;
                    }
                    else
                    {
                        SaveTask.Parameters["@EmailOnStatus"].Value = DBNull.Value;
                    }

                    // ExecuteScalar returns the first column of the first row the procedure
                    // yields. The cast requires an int, so a NULL or missing result throws here
                    // before TaskID is changed.
                    oTask.TaskID = (int)SaveTask.ExecuteScalar();
                }
            }

            return oTask.TaskID;
        }

        /// <summary>
        /// Loads every WorkflowGroups row into a WorkflowGroupList in reader order; an empty table
        /// yields an empty list.
        /// </summary>
        public override WorkflowGroupList GetAllWorkflowGroups()
        {
            WorkflowGroupList allGroups = new WorkflowGroupList();

            using ( SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand SelectAllGroups = new SqlCommand("SELECT * from WorkflowGroups", pplusConn))
                {
                    SelectAllGroups.CommandType = CommandType.Text;
                    SelectAllGroups.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader oRecordSet = SelectAllGroups.ExecuteReader())
                    {
                        while (oRecordSet.Read())
                        {
                            WorkflowGroup oGroup = new WorkflowGroup();
                            oGroup.GroupID = (int)oRecordSet["GroupID"];
                            oGroup.Name = (string)oRecordSet["Name"];
                            oGroup.SecuritySetting = (string)oRecordSet["Security"];
                            // Color holds the 32-bit ARGB integer written by SaveWorkflowGroup.
                            // For example, opaque red (ARGB FF FF 00 00) is stored as -65536, and
                            // FromArgb restores the same color. Every column in this loop is cast
                            // directly, so a NULL in any of them throws.
                            oGroup.Color = Color.FromArgb((int)oRecordSet["Color"]);
                            oGroup.Description = (string)oRecordSet["Description"];

                            allGroups.Add(oGroup);
                        }
                    }
                }
            }

            return allGroups;
        }

        /// <summary>
        /// Returns the group with the given ID. When no row matches, it returns a freshly
        /// constructed WorkflowGroup with its default values, and callers can tell the two cases
        /// apart only through those defaults.
        /// </summary>
        public override WorkflowGroup GetWorkflowGroup(int groupID)
        {
            WorkflowGroup group = new WorkflowGroup();

            using ( SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand SelectOneGroup = new SqlCommand("SELECT * from WorkflowGroups WHERE GroupID = @GroupID", pplusConn))
                {
                    SelectOneGroup.CommandType = CommandType.Text;
                    SelectOneGroup.CommandTimeout = CommandTimeOut;
                    SelectOneGroup.Parameters.AddWithValue("@GroupID", groupID);
                    using (SqlDataReader oRecordSet = SelectOneGroup.ExecuteReader())
                    {
                        if (oRecordSet.Read())
                        {
                            group.GroupID = (int)oRecordSet["GroupID"];
                            group.Name = (string)oRecordSet["Name"];
                            group.SecuritySetting = (string)oRecordSet["Security"];
                            group.Color = Color.FromArgb((int)oRecordSet["Color"]);
                            group.Description = (string)oRecordSet["Description"];
                        }
                    }
                }
            }

            return group;
        }

        /// <summary>
        /// Passes the group to the SaveWorkflowGroup procedure, writes the returned int back into
        /// oGroup.GroupID and returns it. Color is sent as ToArgb so the readers' FromArgb can
        /// restore it. Unlike SaveTask, the text parameters here are fixed to VarChar.
        /// </summary>
        public override int SaveWorkflowGroup( WorkflowGroup oGroup)
        {
            using ( SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand oSave = new SqlCommand("SaveWorkflowGroup", pplusConn))
                {
                    oSave.CommandType = CommandType.StoredProcedure;
                    oSave.CommandTimeout = CommandTimeOut;

                    oSave.Parameters.Add("@GroupID", SqlDbType.Int);
                    oSave.Parameters["@GroupID"].Value = oGroup.GroupID;
                    oSave.Parameters.Add("@Name", SqlDbType.VarChar);
                    oSave.Parameters["@Name"].Value = oGroup.Name;
                    oSave.Parameters.Add("@Security", SqlDbType.VarChar);
                    oSave.Parameters["@Security"].Value = oGroup.SecuritySetting;
                    oSave.Parameters.Add("@Color", SqlDbType.Int);
                    oSave.Parameters["@Color"].Value = oGroup.Color.ToArgb();
                    oSave.Parameters.Add("@Description", SqlDbType.VarChar);
                    oSave.Parameters["@Description"].Value = oGroup.Description;

                    oGroup.GroupID = (int)oSave.ExecuteScalar();
                }

                // Runs after the group ID has been read back, on the still-open connection; it is
                // not reached if the save throws.
                UpdateUsersLastServerUpdate( pplusConn, true, null );
            }

            return oGroup.GroupID;
        }

        public override int GetCountTasksWithWorkflowGroup(int groupID)
        {
            int count = 0;

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand oCommand = new SqlCommand("GetCountTasksWithWorkflowGroup", pplusConn))
                {
                    oCommand.Parameters.AddWithValue("@groupID", groupID);
                    oCommand.Parameters.AddWithValue("@count", 0);
                    oCommand.CommandType = CommandType.StoredProcedure;

                    count = (int)oCommand.ExecuteScalar();
                }
            }

            return count;
        }

        /// <summary>
        /// Same pattern as GetCountTasksWithWorkflowGroup, keyed by task ID: the first value of the
        /// result set is the count, and a NULL or empty result makes the int cast throw.
        /// </summary>
        public override int GetCountTasksWithTaskID(int taskID)
        {
            int count = 0;

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand oCommand = new SqlCommand("GetCountTasksWithTaskID", pplusConn))
                {
                    oCommand.Parameters.AddWithValue("@taskID", taskID);
                    oCommand.Parameters.AddWithValue("@count", 0);
                    oCommand.CommandType = CommandType.StoredProcedure;

                    count = (int)oCommand.ExecuteScalar();
                }
            }

            return count;
        }

        /// <summary>
        /// Deletes only the WorkflowGroups row and returns true even when no row matched, since the
        /// affected count is not checked.
        /// </summary>
        public override bool DeleteWorkflowGroup(int groupID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand oDelete = new SqlCommand("Delete from WorkflowGroups WHERE GroupID = @GroupID", pplusConn))
                {
                    oDelete.CommandType = CommandType.Text;
                    oDelete.CommandTimeout = CommandTimeOut;
                    oDelete.Parameters.AddWithValue("@GroupID", groupID);
                    oDelete.ExecuteNonQuery();
                }
            }

            return true;
        }

        /// <summary>
        /// Deletes only the Tasks row with this ID and returns true whenever the command does not
        /// throw.
        /// </summary>
        public override bool DeleteTask(int taskID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand oDelete = new SqlCommand("Delete from Tasks WHERE TaskID = @TaskID", pplusConn))
                {
                    oDelete.CommandType = CommandType.Text;
                    oDelete.CommandTimeout = CommandTimeOut;
                    oDelete.Parameters.AddWithValue("@TaskID", taskID);
                    oDelete.ExecuteNonQuery();
                }
            }

            return true;
        }

        /// <summary>
        /// Picks the workflow for a quote by ranking every association row from 1 (best) to 8. The
        /// rank depends on whether the row names the quote's client or Guid.Empty, and on whether
        /// order type and segment match exactly or are 0 as a wildcard; rows naming the client
        /// outrank Guid.Empty rows. The lowest rank found wins, and its workflow is loaded on the
        /// same connection. With no match, the new, unloaded Workflow is returned.
        /// </summary>
        public override Workflow FindWorkflow( QuoteWFInfo oQuote )
        {
            // Maps rank to workflow ID. A later row with the same rank overwrites an earlier one,
            // so the last row read at a rank wins.
            Dictionary<int,int> findLevels = new Dictionary<int,int>();
            // Stays -1 when no row ranks, which the > 0 check below treats as no workflow found.
            int finalWorkflowID = -1;
            Workflow oWorkflow = new Workflow();

            using ( SqlConnection pplusConn = new SqlConnection() )
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                // Get all Client / Segment / OrderType associations
                using (SqlCommand SelectAssociations = new SqlCommand("SELECT * from WorkflowAssociations", pplusConn))
                {
                    SelectAssociations.CommandType = CommandType.Text;
                    SelectAssociations.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader oRecordSet = SelectAssociations.ExecuteReader())
                    {
                        while (oRecordSet.Read())
                        {
                            // These direct casts require Client, BusinessSegment, OrderType and
                            // WorkflowID to be non-NULL in every row.
                            Guid client = (Guid)oRecordSet["Client"];
                            int segment = (int)oRecordSet["BusinessSegment"];
                            int orderTypeID = (int)oRecordSet["OrderType"];
                            int workflowID = (int)oRecordSet["WorkflowID"];

                            // A rank of 0 means the row does not apply: it names another client,
                            // or an order type or segment that is neither the quote's value nor 0.
                            // Example: for a quote with client C, order type 5 and segment 2, rows
                            // (C,5,0) and (Empty,5,2) rank 2 and 5, so the first row's workflow is
                            // chosen.
                            int foundLevel = 0;

                            if (client.Equals(oQuote.Client))
                            {
                                if (orderTypeID == oQuote.OrderType)
                                {
                                    if (segment == oQuote.Segment)
                                    {
                                        foundLevel = 1;
                                        findLevels[foundLevel] = workflowID;
                                        // An exact client, order type and segment match is rank 1,
                                        // which nothing can beat, so reading stops at once. The
                                        // rank is stored on the line above because the break skips
                                        // the shared store after the if chain.
                                        break;
                                    }
                                    else if (segment == 0)
                                    {
                                        foundLevel = 2;
                                    }
                                }
                                else if (orderTypeID == 0)
                                {
                                    if (segment == oQuote.Segment)
                                    {
                                        foundLevel = 3;
                                    }
                                    else if (segment == 0)
                                    {
                                        foundLevel = 4;
                                    }
                                }
                            }
                            else if (client.Equals(Guid.Empty))
                            {
                                if (orderTypeID == oQuote.OrderType)
                                {
                                    if (segment == oQuote.Segment)
                                    {
                                        foundLevel = 5;
                                    }
                                    else if (segment == 0)
                                    {
                                        foundLevel = 6;
                                    }
                                }
                                else if (orderTypeID == 0)
                                {
                                    if (segment == oQuote.Segment)
                                    {
                                        foundLevel = 7;
                                    }
                                    else if (segment == 0)
                                    {
                                        foundLevel = 8;
                                    }
                                }
                            }

                            if (foundLevel > 0)
                            {
                                findLevels[foundLevel] = workflowID;
                            }
                        }
                    }
                }

                // Scans ranks in ascending order so the best available match is taken.
                for (int i = 1; i <= 8; i++)
                {
                    if (findLevels.ContainsKey(i))
                    {
                        finalWorkflowID = findLevels[i];
                        break;
                    }
                }

                // Workflow IDs of 0 or below count as none. The call sits inside the using block
                // so it reuses the open connection.
                if (finalWorkflowID > 0)
                {
                    oWorkflow = GetWorkflow(finalWorkflowID, pplusConn);
                }
            }

            return oWorkflow;
        }

        /// <summary>
        /// Loads one workflow header and, when it is found, its steps, tasks, links and
        /// associations, all on the caller's open connection, which this method neither opens nor
        /// closes. It then derives GroupIDs and the task parent and child lists from the loaded
        /// data. A missing row leaves the new Workflow as constructed, and none of the child
        /// loaders run.
        /// </summary>
        private Workflow GetWorkflow(int workflowID, SqlConnection pplusConn)
        {
            Workflow oWorkflow = new Workflow();

            SqlCommand SelectWorkflow = new SqlCommand("SELECT * from Workflows WHERE WorkflowID = @WorkflowID ", pplusConn);
            SelectWorkflow.CommandType = CommandType.Text;
            SelectWorkflow.CommandTimeout = CommandTimeOut;
            SelectWorkflow.Parameters.AddWithValue("@WorkflowID", workflowID);
            SqlDataReader oRecordSet = SelectWorkflow.ExecuteReader();

            if (oRecordSet.Read())
            {
                oWorkflow.WorkflowID = (int)oRecordSet["WorkflowID"];
                oWorkflow.Name = (string)oRecordSet["Name"];

                // A NULL ParentID becomes 0, and NULL EmailSubmitter and IsCustomProcessWF become
                // false. numDays has no null handling and must be present.
                if (oRecordSet["ParentID"] != System.DBNull.Value)
                {
                    oWorkflow.ParentID = (int)oRecordSet["ParentID"];
                }
                else
                {
                    oWorkflow.ParentID = 0;
                }

                if (oRecordSet["EmailSubmitter"] == System.DBNull.Value)
                    oWorkflow.EmailSubmitter = false;
                else
                    oWorkflow.EmailSubmitter = (bool)oRecordSet["EmailSubmitter"];

                if (oRecordSet["IsCustomProcessWF"] == System.DBNull.Value)
                    oWorkflow.IsCustomProcessWF = false;
                else
                    oWorkflow.IsCustomProcessWF = (bool)oRecordSet["IsCustomProcessWF"];

                oWorkflow.NumberOfDays = (int)oRecordSet["numDays"];
            }

            // The reader must be closed before the loaders below run further commands on this
            // connection, because a SqlConnection allows only one open reader at a time unless
            // multiple active result sets are enabled.
            oRecordSet.Close();

            // If we found one, get all the Steps, Tasks, and Links for the workflow.
            if (oWorkflow.WorkflowID > 0)
            {
                oWorkflow.Steps = GetStepsForWorkflow(oWorkflow.WorkflowID, pplusConn);
                oWorkflow.Tasks = GetWorkflowTasksForWorkflow(oWorkflow.WorkflowID, pplusConn);
                // Tasks must already be loaded here, because the link loop below resolves each
                // link's ends through Tasks.
                oWorkflow.TaskLinks = GetLinksForWorkflow(oWorkflow.WorkflowID, pplusConn);
                GetAssociationsForWorkflow(oWorkflow, pplusConn);

                // Collect the group IDs used by the tasks.
                foreach (WorkflowTask oTask in oWorkflow.Tasks)
                {
                    // Adds each distinct positive task group ID not already present, in task
                    // order, and skips group 0 or less. Example: tasks in groups 2, 0, 2 and 5 add
                    // 2 and then 5.
                    if (!oWorkflow.GroupIDs.Contains(oTask.GroupID) && oTask.GroupID > 0)
                        oWorkflow.GroupIDs.Add(oTask.GroupID);
                }

                // Add the proper task key to the ParentTasks and ChildTasks lists.
                foreach (WorkflowLink oLink in oWorkflow.TaskLinks)
                {
                    // Each link is wired both ways, using task keys as indexes into Tasks, and a
                    // link where either end yields null from the indexer is skipped. Example: a
                    // link with parent 3 and child 7 adds 7 to task 3's ChildTasks and 3 to task
                    // 7's ParentTasks.
                    if (oWorkflow.Tasks[oLink.ParentID] != null && oWorkflow.Tasks[oLink.ChildID] != null)
                    {
                        oWorkflow.Tasks[oLink.ParentID].ChildTasks.Add(oLink.ChildID);
                        oWorkflow.Tasks[oLink.ChildID].ParentTasks.Add(oLink.ParentID);
                    }
                }
            }

            return oWorkflow;
        }

        /// <summary>
        /// Opens a connection from sDataBaseLocation and delegates to the private overload. When
        /// the ID is not found, the returned Workflow keeps its constructed WorkflowID.
        /// </summary>
        public override Workflow GetWorkflow(int workflowID)
        {
            Workflow oWorkflow = null;

            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();

                oWorkflow = GetWorkflow(workflowID, pplusConn);
            }

            return oWorkflow;
        }

        /// <summary>
        /// Saves with the timestamp update enabled, on a connection built from
        /// m_sFENMEROConnectionNoEnlist rather than sDataBaseLocation. DateTime.MinValue is passed
        /// as the last-modified value handed to each history save.
        /// </summary>
        public override bool SaveQuoteWFInfo( QuoteWFInfo oQuote )
        {
            using ( SqlConnection pplusConn = new SqlConnection(m_sFENMEROConnectionNoEnlist) )
			{
                pplusConn.Open();

                return SaveQuoteWFInfo( oQuote, true, pplusConn, DateTime.MinValue);
            }
        }

        /// <summary>
        /// This function saves the quote workflow info for a quote.
        /// </summary>
        /// <param name="oQuote">The quote workflow info to save</param>
        /// <param name="bUpdateTimeStamp">A bool indicating whether or not to update the quote's last update time when an entry already exists</param>
        /// <returns>A bool indicating if to was successful or not.</returns>
        public bool SaveQuoteWFInfo( QuoteWFInfo oQuote, bool bUpdateTimeStamp )
        {
            using ( SqlConnection pplusConn = new SqlConnection(m_sFENMEROConnectionNoEnlist))
			{
                pplusConn.Open();

                // Same as the single-argument overload, except that the caller decides whether an
                // existing entry's last update time is refreshed.
                return SaveQuoteWFInfo( oQuote, bUpdateTimeStamp, pplusConn, DateTime.MinValue );
            }
        }

		/// <summary>
		/// Writes the quote's workflow state only when WorkflowID is positive; otherwise nothing is
		/// touched and true is still returned. It updates the QuoteWFInfos row for the QuoteID in
		/// place, or inserts one, and then saves dependent rows and flushes history. Finally it
		/// syncs the quote's queue status and, for an existing entry when asked, sets the last
		/// update time.
		/// </summary>
		private bool SaveQuoteWFInfo(QuoteWFInfo oQuote, bool bUpdateTimeStamp, SqlConnection pplusConn, DateTime quoteLastModified)
		{
			bool bExists = false;
			DataSet oDataSet;
			DataRow oDataRow;

			if (oQuote.WorkflowID > 0)
			{
				//Get any existing entry.
				SqlDataAdapter oDataAdapter = new SqlDataAdapter(new SqlCommand("SELECT * FROM QuoteWFInfos " +
					"WHERE QuoteID = @QuoteID", pplusConn)
					{ CommandType = CommandType.Text, CommandTimeout = CommandTimeOut });
				oDataAdapter.SelectCommand.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);
				// The command builder derives the INSERT or UPDATE that Update runs from this
				// SELECT, and it needs the SELECT to return a primary key or unique column to
				// build an UPDATE. AddWithKey loads that key into the DataTable schema.
				SqlCommandBuilder oCommands = new SqlCommandBuilder(oDataAdapter);
				oDataSet = new DataSet();

				oDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				oDataAdapter.Fill(oDataSet, "QuoteWFInfos");

				// Only the first matching row is used, so each QuoteID is treated as having at
				// most one entry.
				if (oDataSet.Tables[0].Rows.Count > 0)
				{
					bExists = true;
					oDataRow = oDataSet.Tables[0].Rows[0];
				}
				else
				{
					oDataRow = oDataSet.Tables[0].NewRow();
				}

				oDataRow["QuoteID"] = oQuote.QuoteID;
				oDataRow["WorkflowID"] = oQuote.WorkflowID;
				// DateTime.MinValue for StartDate and Guid.Empty for OriginalUser mean not set,
				// and both are stored as NULL.
				if (oQuote.StartDate != DateTime.MinValue)
				{
					oDataRow["StartDate"] = oQuote.StartDate;
				}
				else
				{
					oDataRow["StartDate"] = System.DBNull.Value;
				}
				oDataRow["TotalDays"] = oQuote.TotalDays;
				oDataRow["Completed"] = oQuote.WorkflowCompleted;
				oDataRow["UserContext"] = oQuote.UserContext;
				if (oQuote.OriginalUser == Guid.Empty)
				{
					oDataRow["OriginalUser"] = System.DBNull.Value;
				}
				else
				{
					oDataRow["OriginalUser"] = oQuote.OriginalUser;
				}

				// A new row is added to the table only here, so Update issues an INSERT for it, or
				// an UPDATE for an existing row that was modified.
				if (!bExists)
				{
					oDataSet.Tables[0].Rows.Add(oDataRow);
				}

				// Writes the row through the generated command on pplusConn before the dependent
				// saves below run.
				oDataAdapter.Update(oDataSet, "QuoteWFInfos");

				// Save the QuoteTasks
				SaveQuoteTasks( oQuote, pplusConn );

                // Checking for configuration options.
                if (AppConfig == null || AppConfig.SaveWorkflowQueueNotifications)
                {
                    SaveQuoteNotifications(oQuote, pplusConn);
                }

				// Save the QuoteTaskLinks
				SaveQuoteTaskLinks( oQuote, pplusConn );

				// Save the QuoteSteps
				SaveQuoteSteps( oQuote, pplusConn );

				// Save the QuoteHistorys
				foreach (CommonLibrary.Quotation.HistoryEntry oHistory in oQuote.HistoryEntries)
					SaveQuoteHistory(oHistory, pplusConn, quoteLastModified);

				// Clearing the entries after saving them means a later save of the same
				// QuoteWFInfo object does not write them again.
				oQuote.HistoryEntries.Clear();

				// Make sure to update the workflow queue status
				SqlCommand oWorkflowQueueStatusCommand = new SqlCommand( "SELECT WorkflowQueueStatus FROM Quotes " +
					"WHERE QuoteID = @QuoteID", pplusConn )
					{ CommandType = CommandType.Text, CommandTimeout = CommandTimeOut };
				oWorkflowQueueStatusCommand.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);
				object oWorkflowQueueStatus = oWorkflowQueueStatusCommand.ExecuteScalar();

				// The procedure runs only when the stored status is NULL or differs from
				// CurrentStepID. Example: stored 4 with CurrentStepID 4 skips it, while stored 4
				// with CurrentStepID 5 calls UpdateQuoteWorkflowStatus with 5. If no Quotes row
				// matches, ExecuteScalar gives null and Convert.ToInt32 turns it into 0, so any
				// non-zero CurrentStepID triggers the call.
				if (oWorkflowQueueStatus == System.DBNull.Value  ||
					Convert.ToInt32(oWorkflowQueueStatus) != oQuote.CurrentStepID )
				{
					SqlCommand oWorkflowStatusQueueCommand = new SqlCommand("UpdateQuoteWorkflowStatus", pplusConn)
						{ CommandType = CommandType.StoredProcedure, CommandTimeout = CommandTimeOut,
							Parameters = { {"@WorkflowStatus", SqlDbType.Int } } };
					oWorkflowStatusQueueCommand.Parameters["@WorkflowStatus"].Value = oQuote.CurrentStepID;

					oWorkflowStatusQueueCommand.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
					oWorkflowStatusQueueCommand.Parameters["@QuoteID"].Value = oQuote.QuoteID;
					oWorkflowStatusQueueCommand.ExecuteNonQuery();
				}

				// The last update time is set only for an entry that already existed and only when
				// bUpdateTimeStamp is true; a first-time insert never sets it here.
				if ( bExists && bUpdateTimeStamp)
				{
					SetLastUpdateTime( oQuote.QuoteID, GetServerTime( ), "SaveQuoteWFInfo" );
				}
			}

			return true;
		}
	}
}
