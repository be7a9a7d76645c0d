/*
 * Stores and removes call-size groups for windows and windowsets, the cases of each group keyed by
 * short description, the width/height answer pairs saved under each case, and the target dimension
 * values tied to an answer and measurement kind. It also looks up call-size dimension IDs, links
 * dimension answers to the windows or windowsets that carry a dimension, and reads and saves Looks
 * layout answers. Public methods open their own SqlConnection from m_sPPlusConnectionString, while
 * the private case, answer and delete helpers work on the connection they are handed, which must
 * already be open. Saving a group runs in order: write the group row; only if exactly one row was
 * affected, delete its existing cases and answers; then insert every case and, under each case,
 * every answer, counting successes so the result is true only when all counts match. Window-level
 * methods build inline SQL, and the windowset methods do the same work through stored procedures.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using TormeVex;
using System.Drawing.Imaging;
using System.Text;
using System.Web;
using static TormeVex.SQLHelper;
using System.Linq;
using TormeVex.Caching;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;


namespace WeltaRiaEditor.Data
{
    /// <summary>
    ///   Data access for LookUps - Popups and Window Metrics
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        public void AddWindowDimensionAnswersToTargetDimensionValue(WindowCallSizeGroup group, Guid callSizeAnswerID, float? targetDimensionFloatValue, Guid callSizeDimensionID, MeasurementTypes measurementType)
        {
            // This flag steers three places: the column list, the VALUES list and whether an ELSE
            // UPDATE branch is added. These must stay in step so the INSERT has as many values as
            // columns.
            bool bHaveTargetDimensionValue = targetDimensionFloatValue.HasValue;
            StringBuilder sSQLInsertIntoTable = new StringBuilder();

            // Write SQL for checking if record exists and then subsequent INSERT or UPDATE
            sSQLInsertIntoTable.Append("IF NOT EXISTS( SELECT TOP 1 AnswerID FROM WindowDimensionAnswersToTargetDimensionValue WHERE AnswerID = @AnswerID AND ShortDescription = @ShortDesc AND TargetDimensionKind = @MeasurementType)");

            // if targetDimValue not null then insert else let table null target value on insert
            sSQLInsertIntoTable.Append("INSERT INTO WindowDimensionAnswersToTargetDimensionValue (ShortDescription, DimensionID, AnswerID, TargetDimensionKind");
            // Without a value the column is left out of the INSERT, so the new row takes whatever
            // the table gives that column by default.
            if (bHaveTargetDimensionValue)
            {
                sSQLInsertIntoTable.Append(", TargetDimensionFloatValue");
            }
            sSQLInsertIntoTable.Append(") VALUES (@ShortDesc, @DimensionID, @AnswerID, @MeasurementType");
            if (bHaveTargetDimensionValue)
            {
                sSQLInsertIntoTable.Append(", @TargetDimensionFloatValue");
            }
            sSQLInsertIntoTable.Append(")");

            // With no value there is nothing to update, so the batch is only IF NOT EXISTS ...
            // INSERT and an existing row is left as it is.
            if (bHaveTargetDimensionValue)
            {
                // if targetDimValue not null update value
                sSQLInsertIntoTable.Append("ELSE ");

                sSQLInsertIntoTable.Append(" UPDATE WindowDimensionAnswersToTargetDimensionValue SET TargetDimensionFloatValue = @TargetDimensionFloatValue");
                // The UPDATE filters on the same three keys as the existence check, so it changes
                // the row that check found; DimensionID is written only on insert.
                sSQLInsertIntoTable.Append(" WHERE AnswerID = @AnswerID AND TargetDimensionKind = @MeasurementType AND ShortDescription = @ShortDesc");
            }

            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();

                using (SqlCommand oCommand = oConn.CreateCommand())
                {
                    oCommand.CommandText = sSQLInsertIntoTable.ToString();
                    // @ShortDesc is added without a value and kept in oParameter so the loop can
                    // set it per case; the other parameters stay fixed for every execution.
                    SqlParameter oParameter = oCommand.Parameters.Add("@ShortDesc", SqlDbType.NVarChar);
                    oCommand.Parameters.AddWithValue("@DimensionID", callSizeDimensionID);
                    oCommand.Parameters.AddWithValue("@AnswerID", callSizeAnswerID);
                    oCommand.Parameters.AddWithValue("@MeasurementType", (int)measurementType);
                    // The parameter is added only when the SQL text refers to it, matching the
                    // branches that built the text above.
                    if (bHaveTargetDimensionValue == true)
                        oCommand.Parameters.Add("@TargetDimensionFloatValue", SqlDbType.Float).Value = (double)targetDimensionFloatValue.Value;

                    // An empty Cases collection runs no statement. Each case executes separately
                    // with no transaction, so an exception partway leaves earlier cases written.
                    foreach (WindowCallSizeCase callSizeCase in group.Cases)
                    {
                        oParameter.Value = callSizeCase.ShortDescription;
                        oCommand.ExecuteNonQuery();
                    }
                }
            }
        }


        /// <summary>
        /// Deletes, for each case in the group, the target-value row that matches the answer, the
        /// case short description and the measurement kind. One command is reused, and only the
        /// short description value changes per case.
        /// </summary>
        public void DeleteWindowDimensionAnswersToTargetDimensionValue(WindowCallSizeGroup group, Guid answerID, MeasurementTypes measurementType)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    conn.Open();
                    cmd.Parameters.AddWithValue("@AnswerID", answerID);
                    cmd.Parameters.AddWithValue("@MeasurementType", (int)measurementType);
                    cmd.Parameters.Add("@ShortDescription", SqlDbType.NVarChar);
                    foreach (WindowCallSizeCase callSizeCase in group.Cases)
                    {
                        // A null short description is sent as an empty string, so it matches only
                        // rows stored with an empty string, the same mapping
                        // HasWindowDimensionAnswersToTargetDimensionValueRecord uses.
                        cmd.Parameters["@ShortDescription"].Value = callSizeCase.ShortDescription == null ? string.Empty : callSizeCase.ShortDescription;
                        cmd.CommandText = "DELETE FROM WindowDimensionAnswersToTargetDimensionValue WHERE " +
                            "AnswerID = @AnswerID " + "AND ShortDescription = @ShortDescription " + "AND TargetDimensionKind = @MeasurementType";
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }
        /// <summary>
        /// Removes every target-value row whose short description is mapped to group iGroupID in
        /// WindowCallSizeGroupToShortDescription, whatever its answer or measurement kind. It reads
        /// that mapping to find the short descriptions, so it has to run while the mapping rows
        /// still exist. iGroupID is an int, so only its digits and sign are placed in the query
        /// text.
        /// </summary>
        public void DeleteCasesFromWindowDimensionAnswersToTargetDimensionValue(int iGroupID)
        {
            //Get list of case to delete by their ShortDesc
            string sSQL = "SELECT * FROM WindowCallSizeGroupToShortDescription WHERE GroupID = " + iGroupID.ToString();
            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();
                SqlCommand oGenericCommand = oConn.CreateCommand();
                oGenericCommand.CommandText = sSQL;
                SqlDataAdapter oDataAdapter = new SqlDataAdapter(oGenericCommand);
                DataSet oDataSet = new DataSet();
                oDataAdapter.Fill(oDataSet);
                // No mapping rows means nothing to delete; the early return still passes through
                // the using block, which closes the connection.
                if (oDataSet.Tables.Count == 0 || oDataSet.Tables[0].Rows.Count == 0)
                    return;

                foreach (DataRow drRow in oDataSet.Tables[0].Rows)
                {
                    SqlCommand oDeleteCommand = oConn.CreateCommand();
                    // The cast to string throws if ShortDesc is DBNull for a row, and rows deleted
                    // before that point stay deleted.
                    oDeleteCommand.Parameters.AddWithValue("@OldShortDesc", (string)drRow["ShortDesc"]);
                    oDeleteCommand.CommandText =
                            "Delete From WindowDimensionAnswersToTargetDimensionValue " +
                            "WHERE ShortDescription = @OldShortDesc;";
                    oDeleteCommand.ExecuteNonQuery();
                }
            }
        }


        /// <summary>
        /// Writes a window call-size group, with an UPDATE when editGroup is true and an INSERT
        /// otherwise, then replaces its cases and answers. It returns false at once if the
        /// connection string check fails or the group is null. Example: 2 cases and 3 answers need
        /// the group write to affect 1 row, 2 case inserts and 6 answer inserts to succeed before
        /// it returns true.
        /// </summary>
        public bool AddWindowCallSizeGroup(WindowCallSizeGroup oGroup, bool editGroup)
        {
            if (!ValidPPConnectionString())
                return false;

            if (oGroup == null)
                return false;

            StringBuilder sbQuery = new StringBuilder();
            bool bAddGroup = false;
            // Both branches use the same four parameters: the UPDATE uses @GroupID only in its
            // WHERE clause, while the INSERT writes it into the ID column.
            List<SqlParameter> foundationInsertParams = new List<SqlParameter>();

            if (editGroup)
            {
                sbQuery.AppendLine("UPDATE WindowCallSizeGroups SET");
                sbQuery.AppendLine("Name = @GroupName");
                sbQuery.AppendLine(", AssignedEntryDoor = @AssignedEntryDoor");
                sbQuery.AppendLine(", AssignedEntryDoorSidelite = @AssignedEntryDoorSidelite");
                sbQuery.AppendLine("WHERE ID = @GroupID");
            }
            else
            {
                sbQuery.AppendLine("INSERT INTO WindowCallSizeGroups");
                sbQuery.AppendLine("(");
                sbQuery.AppendLine("ID");
                sbQuery.AppendLine(", Name");
                sbQuery.AppendLine(", AssignedEntryDoor");
                sbQuery.AppendLine(", AssignedEntryDoorSidelite");
                sbQuery.AppendLine(")");
                sbQuery.AppendLine("VALUES");
                sbQuery.AppendLine("(");
                sbQuery.Append("@GroupID, @GroupName");
                sbQuery.Append(", @AssignedEntryDoor, @AssignedEntryDoorSidelite");
                sbQuery.AppendLine(")");
            }

            foundationInsertParams.Add(new SqlParameter("@GroupName", oGroup.Name));
            foundationInsertParams.Add(new SqlParameter("@GroupID", oGroup.ID));
            foundationInsertParams.Add(new SqlParameter("@AssignedEntryDoor", oGroup.AssignedEntryDoor));
            foundationInsertParams.Add(new SqlParameter("@AssignedEntryDoorSidelite", oGroup.AssignedEntryDoorSidelite));
            int savedCases = 0;
            int savedAnswers = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlCommand addGroup = new SqlCommand(sbQuery.ToString(), conn);
                addGroup.Parameters.AddRange(foundationInsertParams.ToArray());

                // Success means exactly one affected row. An UPDATE for a group ID that is not in
                // the table affects 0 rows and leaves bAddGroup false.
                if (addGroup.ExecuteNonQuery() == 1)
                {
                    //added group successfully
                    bAddGroup = true;
                }

                //add WindowCallSizeCases
                if (bAddGroup)
                {
                    // Old cases and answers are removed only after the group row was written, so
                    // saving again replaces them instead of adding duplicates. When the group
                    // write fails there is no delete, yet the loop below still inserts, and the
                    // method returns false.
                    DeleteWindowCallSizeCases(oGroup, conn);
                }

                // Answers belong to the group, not to one case: every entry in CallSizeAnswers is
                // stored once under each case's short description.
                foreach (WindowCallSizeCase oCase in oGroup.Cases)
                {
                    if (AddWindowCallSizeCase(oCase, oGroup, conn))
                    {
                        savedCases++;
                    }


                    //add WindowCallSizeAnswers
                    foreach (WindowCallSizeAnswer oAnswer in oGroup.CallSizeAnswers)
                    {
                        // AddWindowCallSizeAnswer reads ShortDescription.Length, so a case with a
                        // null short description throws here. An answer can still be saved and
                        // counted when its case insert returned false.
                        if (AddWindowCallSizeAnswer(oCase.ShortDescription, oAnswer, conn))
                            savedAnswers++;
                    }
                }
            }

            // The expected answer count is answers times cases. Example: 3 answers across 2 cases
            // must give 6 successful inserts.
            return bAddGroup
                && savedCases == oGroup.Cases.Count
                && savedAnswers == (oGroup.CallSizeAnswers.Count * oGroup.Cases.Count);
        }

        public bool AddWindowsetCallSizeGroup(WindowCallSizeGroup oGroup, bool editGroup)
        {
            if (!ValidPPConnectionString())
                return false;

            if (oGroup == null)
                return false;

            StringBuilder sbQuery = new StringBuilder();
            bool bAddGroup = false;
            List<SqlParameter> foundationInsertParams = new List<SqlParameter>();

            // ID and Name are passed as strings, and Name.ToString() throws if the group has no
            // name.
            foundationInsertParams.Add(new SqlParameter("@GroupID", oGroup.ID.ToString()));
            foundationInsertParams.Add(new SqlParameter("@GroupName", oGroup.Name.ToString()));
            foundationInsertParams.Add(new SqlParameter("@HasEntryDoorSchema", true));
            foundationInsertParams.Add(new SqlParameter("@AssignedEntryDoor", oGroup.AssignedEntryDoor));
            foundationInsertParams.Add(new SqlParameter("@AssignedEntryDoorSidelite", oGroup.AssignedEntryDoorSidelite));

            int savedCases = 0;
            int savedAnswers = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlCommand command = new SqlCommand(@"AddEditWindowsetCallSizeGroups", conn){ CommandType = System.Data.CommandType.StoredProcedure };

                command.Parameters.AddRange(foundationInsertParams.ToArray());

                // The count returned by ExecuteNonQuery is what the procedure's statements report.
                // If the procedure sets NOCOUNT ON, SQL Server returns -1, and this check then
                // fails.
                if (command.ExecuteNonQuery() == 1)
                {
                    //added group successfully
                    bAddGroup = true;
                }

                //add Cases
                if (bAddGroup)
                {
                    // Same order as the window version: the windowset's cases are cleared only
                    // after the group write reported one row.
                    DeleteWindowsetCallSizeCases(oGroup, conn);
                }

                foreach (WindowCallSizeCase oCase in oGroup.Cases)
                {
                    if (AddWindowsetCallSizeCase(oCase, oGroup, conn))
                    {
                        savedCases++;
                    }


                    //add WindowCallSizeAnswers
                    foreach (WindowCallSizeAnswer oAnswer in oGroup.CallSizeAnswers)
                    {
                        if (AddWindowsetCallSizeAnswer(oCase.ShortDescription, oAnswer, conn))
                            savedAnswers++;
                    }
                }
            }

            return bAddGroup
                && savedCases == oGroup.Cases.Count
                && savedAnswers == (oGroup.CallSizeAnswers.Count * oGroup.Cases.Count);
        }

        private bool AddWindowCallSizeCase(WindowCallSizeCase oCase, WindowCallSizeGroup oGroup, SqlConnection oConn)
        {
            // Failed preconditions return false instead of throwing, and the caller counts that as
            // an unsaved case.
            if (!ValidPPConnectionString())
                return false;

            if (oCase == null)
                return false;

            if (oGroup == null)
                return false;

            StringBuilder sbQuery = new StringBuilder();
            bool bAddACase = false;

            sbQuery.Append("INSERT INTO WindowCallSizeGroupToShortDescription (GroupID, ShortDesc, Series, ProductType, Shape, BaseProductType, ProductConfig) VALUES (");
            sbQuery.Append(oGroup.ID.ToString() + ",@ShortDesc, ");

            if (oCase.Series != null)
            {
                sbQuery.Append(oCase.Series.ID.ToString() + ", ");
            }
            else
            {
                sbQuery.Append("NULL, ");
            }

            if (oCase.ProductType != null)
            {
                sbQuery.Append(oCase.ProductType.ID.ToString() + ", ");
            }
            else
            {
                sbQuery.Append("NULL, ");
            }

            if (oCase.Shape != null)
            {
                sbQuery.Append(oCase.Shape.ID.ToString() + ", ");
            }
            else
            {
                sbQuery.Append("NULL, ");
            }

            if (oCase.BaseProductType != null)
            {
                sbQuery.Append(oCase.BaseProductType.ID.ToString() + ", ");
            }
            else
            {
                sbQuery.Append("NULL, ");
            }

            // The last column also closes the VALUES list and the statement, so this branch ends
            // in ");" where the four above end in ", ".
            if (oCase.ProductConfig != null)
            {
                sbQuery.Append(oCase.ProductConfig.ID.ToString() + ");");
            }
            else
            {
                sbQuery.Append("NULL);");
            }


            SqlCommand command = new SqlCommand(sbQuery.ToString(), oConn);
            command.Parameters.AddWithValue("@ShortDesc", oCase.ShortDescription);

            // A case counts as saved only when the INSERT reports exactly one row.
            if (command.ExecuteNonQuery() == 1)
            {
                //added group successfully
                bAddACase = true;
            }

            return bAddACase;
        }

        /// <summary>
        /// Stored-procedure version of AddWindowCallSizeCase. When a reference is null its
        /// parameter is not added at all, and SQL Server then accepts the call only if
        /// AddWindowsetCallSizeCase declares a default for that parameter.
        /// </summary>
        private bool AddWindowsetCallSizeCase(WindowCallSizeCase oCase, WindowCallSizeGroup oGroup, SqlConnection oConn)
        {
            if (!ValidPPConnectionString())
                return false;

            if (oCase == null)
                return false;

            if (oGroup == null)
                return false;

            StringBuilder sbQuery = new StringBuilder();
            bool bAddACase = false;

            SqlCommand command = new SqlCommand("AddWindowsetCallSizeCase", oConn);
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.Parameters.AddWithValue("@GroupID", oGroup.ID);
            command.Parameters.AddWithValue("@ShortDesc", oCase.ShortDescription);

            if (oCase.Series != null)
            {
                command.Parameters.AddWithValue("@Series", oCase.Series.ID);
            }

            if (oCase.ProductType != null)
            {
                command.Parameters.AddWithValue("@ProductType", oCase.ProductType.ID);
            }

            if (oCase.Shape != null)
            {
                command.Parameters.AddWithValue("@Shape", oCase.Shape.ID);
            }

            if (oCase.BaseProductType != null)
            {
                command.Parameters.AddWithValue("@BaseProductType", oCase.BaseProductType.ID);
            }

            if (oCase.ProductConfig != null)
            {
                command.Parameters.AddWithValue("@ProductConfig", oCase.ProductConfig.ID);
            }

            // As with the inline version, the case counts as saved only when one affected row is
            // reported.
            if (command.ExecuteNonQuery() == 1)
            {
                //added group successfully
                bAddACase = true;
            }

            return bAddACase;
        }


        /// <summary>
        /// Stores one width/height answer pair under a short description in WindowCallSizeAnswers.
        /// An empty short description returns false, while a null one throws when its Length is
        /// read. The answer, its Height and its Width must all be non-null, because both IDs are
        /// written.
        /// </summary>
        private bool AddWindowCallSizeAnswer(string ShortDescription, WindowCallSizeAnswer oAnswer, SqlConnection oConn)
        {
            if (!ValidPPConnectionString())
                return false;

            if (ShortDescription.Length == 0)
                return false;

            if (oAnswer == null || oAnswer.Height == null || oAnswer.Width == null)
                return false;

            StringBuilder sbQuery = new StringBuilder();
            bool bAddAnswer = false;

            sbQuery.Append("INSERT INTO WindowCallSizeAnswers (ShortDescription, CallWidthAnswerID, CallHeightAnswerID");
            sbQuery.Append(") VALUES (@ShortDescription, @CallWidthAnswerID, @CallHeightAnswerID");
            sbQuery.Append(")");
            SqlCommand command = new SqlCommand(sbQuery.ToString(), oConn);
            command.Parameters.AddWithValue("@ShortDescription", ShortDescription);
            command.Parameters.AddWithValue("@CallWidthAnswerID", oAnswer.Width.ID);
            command.Parameters.AddWithValue("@CallHeightAnswerID", oAnswer.Height.ID);

            // One affected row counts as saved, and each success adds one to savedAnswers in
            // AddWindowCallSizeGroup.
            if (command.ExecuteNonQuery() == 1)
            {
                bAddAnswer = true;
            }

            return bAddAnswer;
        }

        /// <summary>
        /// Stored-procedure counterpart of AddWindowCallSizeAnswer, with the same precondition
        /// checks and the same three parameter names.
        /// </summary>
        private bool AddWindowsetCallSizeAnswer(string ShortDescription, WindowCallSizeAnswer oAnswer, SqlConnection oConn)
        {
            if (!ValidPPConnectionString())
                return false;

            if (ShortDescription.Length == 0)
                return false;

            if (oAnswer == null || oAnswer.Height == null || oAnswer.Width == null)
                return false;

            StringBuilder sbQuery = new StringBuilder();
            bool bAddAnswer = false;

            SqlCommand command = new SqlCommand(@"AddWindowsetCallSizeAnswer", oConn) { CommandType = System.Data.CommandType.StoredProcedure };

            command.Parameters.AddWithValue("@ShortDescription", ShortDescription);
            command.Parameters.AddWithValue("@CallWidthAnswerID", oAnswer.Width.ID);
            command.Parameters.AddWithValue("@CallHeightAnswerID", oAnswer.Height.ID);

            if (command.ExecuteNonQuery() == 1)
            {
                bAddAnswer = true;
            }

            return bAddAnswer;
        }

        /// <summary>
        /// Deletes a window group and its dependent rows in one batch. Answers and target-value
        /// rows are deleted first because their subqueries find short descriptions through the
        /// mapping rows. The mapping rows come next, and the group row last. The batch has no
        /// explicit transaction, so a failure partway leaves the earlier deletes in place.
        /// </summary>
        public void DeleteWindowCallSizeGroup(int groupId)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.Parameters.AddWithValue("@GroupID", groupId);
                    cmd.CommandText = "DELETE FROM WindowCallSizeAnswers WHERE ShortDescription IN " +
                                      "(SELECT ShortDesc FROM WindowCallSizeGroupToShortDescription WHERE GroupID = @GroupID) ; " +
                                      "DELETE FROM WindowDimensionAnswersToTargetDimensionValue WHERE ShortDescription IN " +
                                      "(SELECT ShortDesc FROM WindowCallSizeGroupToShortDescription WHERE GroupID = @GroupID) ; " +
                                      "DELETE FROM WindowCallSizeGroupToShortDescription WHERE GroupID = @GroupID ; " +
                                      "DELETE FROM WindowCallSizeGroups WHERE ID = @GroupID";

                    cmd.ExecuteNonQuery(); // Delete the case records.
                }
            }
        }

        /// <summary>
        /// Windowset counterpart of DeleteWindowCallSizeGroup. All of the deleting is done inside
        /// the DeleteWindowsetCallSizeGroup stored procedure.
        /// </summary>
        public void DeleteWindowsetCallSizeGroup(int groupId)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("DeleteWindowsetCallSizeGroup", conn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@GroupID", groupId);

                    cmd.ExecuteNonQuery(); // Delete the case records.
                }
            }
        }

        /// <summary>
        /// Removes the answers whose short descriptions are mapped to the group, then the mapping
        /// rows themselves. The group row and the target-value rows are kept. It runs on the
        /// caller's open connection and returns false only when a precondition fails; otherwise it
        /// returns true after executing.
        /// </summary>
        private bool DeleteWindowCallSizeCases(WindowCallSizeGroup group, SqlConnection connection)
        {
            if (!ValidPPConnectionString()) return false;
            if (group == null) return false;

            using (SqlCommand command = connection.CreateCommand())
            {
                // Answers are deleted before the mapping, because the subquery needs the mapping
                // rows to list the group's short descriptions.
                command.CommandText = "DELETE FROM WindowCallSizeAnswers WHERE ShortDescription IN " +
                                      "(SELECT ShortDesc FROM WindowCallSizeGroupToShortDescription WHERE GroupID = @GroupID); ";
                command.CommandText += "DELETE FROM WindowCallSizeGroupToShortDescription WHERE GroupID = @GroupID";
                command.Parameters.AddWithValue("@GroupID", group.ID);
                command.ExecuteNonQuery(); // Delete the case records.
            }

            return true;
        }

        /// <summary>
        /// Stored-procedure counterpart of DeleteWindowCallSizeCases, called on the caller's open
        /// connection.
        /// </summary>
        private bool DeleteWindowsetCallSizeCases(WindowCallSizeGroup group, SqlConnection connection)
        {
            if (!ValidPPConnectionString()) return false;
            if (group == null) return false;

            using (SqlCommand command = connection.CreateCommand())
            {
                command.CommandText = "DeleteWindowsetCallSizeCases";
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@GroupID", group.ID);
                command.ExecuteNonQuery(); // Delete the case records.
            }

            return true;
        }

        /// <summary>
        /// Returns the DimensionID values for call width or call height from WindowDimensions or
        /// Dimensions. It matches on BackendName first and, only when nothing matches, on
        /// MeasurementType. Example: isWindowLevel false and isWidth true query Dimensions for
        /// "Overall Call Width", then fall back to MeasurementType SZ_CallWidth.
        /// </summary>
        public List<Guid> GetCallSizeDimensionIDs(bool isWindowLevel, bool isWidth)
        {
            string tableName = isWindowLevel ? "WindowDimensions" : "Dimensions";
            MeasurementTypes measurementkind = isWidth ? MeasurementTypes.SZ_CallWidth : MeasurementTypes.SZ_CallHeight;
            string backendName;
            if (isWidth)
                backendName = isWindowLevel ? "Call Width" : "Overall Call Width";
            else
                backendName = isWindowLevel ? "Call Height" : "Overall Call Height";

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    List<Guid> dimIDs = new List<Guid>();

                    // get the dimensionIDs by using their backend names
                    cmd.CommandText = "select DimensionID from " + tableName + " where BackendName = @BackendName";
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@BackendName", backendName);
                    // The reader must be disposed before the same command runs again, because a
                    // connection without MARS allows only one open reader.
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                            dimIDs.Add(reader.GetGuid(0));
                    }

                    // if none are found, get the dimensionIDs by using their measurement kind
                    if (dimIDs.Count == 0)
                    {
                        cmd.CommandText = "select DimensionID from " + tableName + " where MeasurementType = @MeasurementType";
                        // Clearing drops @BackendName, so the reused command carries only the
                        // parameter its new text uses.
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@MeasurementType", (int)measurementkind);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                                dimIDs.Add(reader.GetGuid(0));
                        }
                    }

                    // The list is empty, not null, when neither query finds a row.
                    return dimIDs;
                }
            }
        }

        /// <summary>
        /// Links a dimension answer to every window that has the dimension, adding a
        /// WindowDimensionsToDimensionAnswers row only where that triple is missing, so repeated
        /// calls create no duplicates. Empty GUIDs, or no window carrying the dimension, make it a
        /// no-op. The window list is read on its own connection before this one opens.
        /// </summary>
        public void AddWindowDimensionToDimensionAnswer(Guid dimensionID, Guid answerID)
        {
            if (dimensionID == Guid.Empty || answerID == Guid.Empty)
                return;

            List<int> windowIDs = GetWindowsThatHaveDimension(dimensionID);
            if (windowIDs == null || windowIDs.Count.Equals(0))
                return;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                foreach (var windowID in windowIDs)
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM WindowDimensionsToDimensionAnswers " +
                            "WHERE DimensionID = @DimensionID AND AnswerID = @AnswerID AND WindowID = @WindowID) " +
                            "INSERT INTO WindowDimensionsToDimensionAnswers (DimensionID, AnswerID, WindowID) " +
                            "Values (@DimensionID, @AnswerID, @WindowID)";
                        cmd.Parameters.AddWithValue("@DimensionID", dimensionID);
                        cmd.Parameters.AddWithValue("@AnswerID", answerID);
                        cmd.Parameters.AddWithValue("@WindowID", windowID);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Windowset counterpart of AddWindowDimensionToDimensionAnswer. It writes to
        /// DimensionsToDimensionAnswers, keyed by WindowsetID, with the same empty-GUID checks and
        /// existence check.
        /// </summary>
        public void AddWindowsetDimensionToDimensionAnswer(Guid dimensionID, Guid answerID)
        {
            if (dimensionID == Guid.Empty || answerID == Guid.Empty)
                return;

            List<int> windowsetIDs = GetWindowsetsThatHaveDimension(dimensionID);
            if (windowsetIDs == null || windowsetIDs.Count.Equals(0))
                return;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                foreach (var windowsetID in windowsetIDs)
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM DimensionsToDimensionAnswers " +
                            "WHERE DimensionID = @DimensionID AND AnswerID = @AnswerID AND WindowsetID = @WindowsetID) " +
                            "INSERT INTO DimensionsToDimensionAnswers (DimensionID, AnswerID, WindowsetID) " +
                            "Values (@DimensionID, @AnswerID, @WindowsetID)";
                        cmd.Parameters.AddWithValue("@DimensionID", dimensionID);
                        cmd.Parameters.AddWithValue("@AnswerID", answerID);
                        cmd.Parameters.AddWithValue("@WindowsetID", windowsetID);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Lists the IDs of windows linked to the dimension in WindowsToDimensions. It returns an
        /// empty list, never null, when there are none.
        /// </summary>
        private List<int> GetWindowsThatHaveDimension(Guid dimensionID)
        {
            List<int> list = new List<int>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT WindowID FROM WindowsToDimensions WHERE DimensionID = @DimensionID";
                    cmd.Parameters.AddWithValue("@DimensionID", dimensionID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                            list.Add(reader.GetInt32(0));
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Lists the IDs of windowsets linked to the dimension in WindowSetsToDimensions. It
        /// returns an empty list when there are none.
        /// </summary>
        public List<int> GetWindowsetsThatHaveDimension(Guid dimensionID)
        {
            List<int> list = new List<int>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT WindowsetID FROM WindowSetsToDimensions WHERE DimensionID = @DimensionID";
                    cmd.Parameters.AddWithValue("@DimensionID", dimensionID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                            list.Add(reader.GetInt32(0));
                    }
                }
            }
            return list;
        }

        public bool HasWindowDimensionAnswersToTargetDimensionValueRecord(WindowCallSizeGroup group, Guid callSizeAnswerID, MeasurementTypes measurementType)
        {
            bool bReturnValue = false;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                StringBuilder sbSQLQuery = new StringBuilder();
                sbSQLQuery.Append("SELECT TOP 1 AnswerID FROM WindowDimensionAnswersToTargetDimensionValue WHERE AnswerID = @AnswerID AND TargetDimensionKind = @MeasurementType");
                if (group.Cases.Count > 0)
                {
                    sbSQLQuery.Append(" AND (");
                    for (int i = 0; i < group.Cases.Count; i++)
                    {
                        if (i > 0)
                            sbSQLQuery.Append(" OR ");

                        sbSQLQuery.Append("ShortDescription = @ShortDesc" + i.ToString());
                    }
                    sbSQLQuery.Append(")");
                }

                using (SqlCommand oCommand = conn.CreateCommand())
                {
                    oCommand.CommandText = sbSQLQuery.ToString();
                    oCommand.Parameters.AddWithValue("@AnswerID", callSizeAnswerID);
                    oCommand.Parameters.AddWithValue("@MeasurementType", (int)measurementType);
                    // Parameter names use the same index i as the text built above, so @ShortDescN
                    // is always bound to Cases[N].
                    for (int i = 0; i < group.Cases.Count; i++)
                    {
                        // Null short descriptions become empty strings, the same mapping
                        // DeleteWindowDimensionAnswersToTargetDimensionValue uses.
                        oCommand.Parameters.Add("@ShortDesc" + i.ToString(), SqlDbType.NVarChar).Value = group.Cases[i].ShortDescription ?? string.Empty;
                    }
                    using (SqlDataReader oReader = oCommand.ExecuteReader())
                    {
                        // One row from TOP 1 is enough to answer yes, so a single Read decides the
                        // result.
                        if (oReader.Read())
                            bReturnValue = true;
                    }
                }
            }

            return bReturnValue;
        }


        /// <summary>
        /// returns an AnswerList containing all answers to all Questions of
        /// LayoutQuestionType.Look.
        /// </summary>
        public AnswerList GetAllLooksAnswers()
        {
            AnswerList oRetVal = new AnswerList();
            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();
                using (SqlCommand oCommand = new SqlCommand(@"SELECT DISTINCT la.AnswerID, la.DisplayName, la.AnswerOrder " +
                     "FROM LayoutAnswers la INNER JOIN " +
                         "LayoutQuestionsToAnswers q2a ON la.AnswerID = q2a.AnswerID INNER JOIN " +
                         "LayoutQuestions lq ON lq.QuestionID = q2a.QuestionID " +
                     "WHERE lq.LayoutQuestionType = " + (int)LayoutQuestionType.Look + " " +
                     "ORDER BY la.AnswerOrder", oConn))
                {
                    using (SqlDataReader oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            Answer oAnswer = new Answer();
                            oAnswer.AnswerID = oReader.GetGuid(0);
                            oAnswer.DisplayName = oReader.GetString(1);
                            oRetVal.Add(oAnswer);
                        }
                    }
                }
            }

            return oRetVal;
        }

        /// <summary>
        /// This function gets all of the Questions and Answers for the
        /// LooksQuestionType.  The
        /// Questions/Answers are returned in a list, one list for each
        /// window-set id.  So... the len of the lists (sum of all the
        /// lists)  ... represents the number of assignments of
        /// questions/answers to windowset.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="windowsets"></param>
        private void GetLooksAnswerAssignments(SqlConnection conn, Dictionary<int, WindowSetInTree> windowsets)
        {
            // Runs on the caller's open connection. Rows whose WindowSetID is not a key in the
            // dictionary are skipped. Existing LooksAssignments are not cleared, so calling this
            // twice for the same dictionary adds each assignment twice.
            using (SqlCommand oComand = conn.CreateCommand())
            {
                oComand.CommandText = "SELECT q2a.QuestionID, q2a.AnswerID, q2a.WindowSetID " +
                      "FROM LayoutQuestionsToAnswers q2a " +
                      "WHERE q2a.QuestionID IN " +
                      "(SELECT lq.QuestionID " +
                      "FROM LayoutQuestions lq " +
                      "WHERE lq.LayoutQuestionType = " + (int)LayoutQuestionType.Look + ")";

                using (SqlDataReader oReader = oComand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        int iMappedID = oReader.GetInt32(2);
                        WindowSetInTree oWindowSet;
                        if (windowsets.TryGetValue(iMappedID, out oWindowSet))
                        {
                            QuestionAnswerAssignment oAssignment = new QuestionAnswerAssignment();
                            oAssignment.QuestionID = oReader.GetGuid(0);
                            oAssignment.AnswerID = oReader.GetGuid(1);
                            oAssignment.MappedID = iMappedID;
                            // RecordExists marks rows loaded from the database, so they are not
                            // treated as new assignments.
                            oAssignment.RecordExists = true; // this info is already in DB
                            oWindowSet.LooksAssignments.Add(oAssignment);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Save window set layout assignments.
        /// </summary>
        /// <param name="WSID">windowset id.</param>
        /// <param name="Assignments">list of questions/answers.</param>
        /// <param name="PPlusConn">database connection.</param>
        /// <param name="Trans">database transaction.</param>
        /// <param name="LayoutQuestionType">the question type to be saved</param>
        private void SaveLayoutAssignments(int WSID,
            QuestionAnswerAssignmentList Assignments,
            SqlConnection PPlusConn, SqlTransaction Trans,
            int LayoutQuestionType)
        {
            // The windowset's question is fetched lazily and at most once, and only when some
            // assignment still has an empty QuestionID.
            QuestionAssignment oQAssignment = null;

            // ok... we are going to create a new question_answer mapping.
            // first we need to create a new question_window if any exist..
            // In this way we can save all the questions and answers from
            // client side that have not been saved yet.
            foreach (QuestionAnswerAssignment oAAssignment in Assignments)
            {
                if (Guid.Empty.Equals(oAAssignment.QuestionID))
                {
                    if (null == oQAssignment)
                    {
                        // A null result ends the method before anything is saved, including
                        // assignments that already had a question.
                        oQAssignment = GetLayoutQuestionAssignment(WSID, PPlusConn, Trans, LayoutQuestionType);
                        if (null == oQAssignment)
                        {
                            return;
                        }
                    }

                    // Every unassigned answer gets the same question, the one found for this
                    // windowset and layout type.
                    oAAssignment.QuestionID = oQAssignment.QuestionID;
                }
            }

            // ok... now we have the parent question, and the parent answer, so let's
            // save them to the database.
            if (null != oQAssignment && false == oQAssignment.RecordExists)
            {
                // The question record is saved before any answer record, so the answers written
                // below have their parent question in place.
                SaveQuestionAssignmentRecord(QuestionLevel.WindowSetLayoutQuestions, oQAssignment, PPlusConn, Trans, false);
            }

            //
            // the users has changed the question assignment, so we need to update the new assignments to
            // MelmeVan...  and setup the oAAssignment to have a RecordExists value of TRUE...
            //   ... so that we don't run the code ever again...
            //
            foreach (QuestionAnswerAssignment oAAssignment in Assignments)
            {
                // Only assignments flagged NeedsSave are written, and rows loaded with
                // RecordExists set are left alone.
                if (oAAssignment.NeedsSave)
                {
                    SaveQuestionAnswerAssignmentRecord(QuestionLevel.WindowSetLayoutQuestions, oAAssignment, PPlusConn, Trans);
                    // SaveSucceeded is called only when there is no transaction; within a
                    // transaction it is not called here, and the assignment keeps its current save
                    // state.
                    if (null == Trans)
                    {
                        // if the transaction is null we know that the file was never
                        // subbmitted to XMLExpress... so there for we know that the
                        // data  was submitted successfully.. this only happens in the
                        // editor... so there is no extra code to worry about here.
                        oAAssignment.SaveSucceeded();
                    }
                }
            }
        }

    } // end class.
} // end namespace
