/*
 * Reads and saves entry-door editor data in SQL Server: slab definitions with their
 * question/answer and glass links, main glass questions and answers, glass offset groups, and call
 * sizes. Public readers open their own connection from the stored connection string after
 * validating it. Private helpers take a caller's connection and leave it open, so several queries
 * share one connection, and each reader is closed before the next command. Saving loads the
 * affected definition, glass and answer rows into one DataSet and edits them in memory, using
 * negative placeholder IDs for new definitions. Definitions are then written first, so an insert
 * handler can replace each placeholder with the database identity in the child rows before those
 * rows are written.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using ZALDETIA.Data;
using ZALDETIA.Services;
using ZALDETIA.Services.Data;
using WeltaRiaLogger;
using ZALDETIA.RulesInfoObjects;
using ZALDETIA.Services.Common;
using Newtonsoft.Json;
using PKTools.PricingRemovals.Objects;
using PKTools.PricingRemovals.RemovablesInfoConstructor.Data;
using PKTools.PricingRemovals.RemovablesInfoConstructor.Helpers;
using PKTools.PricingRemovals.RemovablesInfoConstructor.Logic.DFADependencyGraph.Entities;
using PKTools.PricingRemovals.RemovablesInfoConstructor.Logic.DFADependencyGraph.NonPhysicalData;
using PKTools.PricingRemovals.Utilities;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess
    {
        /// <summary>
        /// Collects every question/answer pair linked to one slab definition. The caller owns the
        /// connection: it is opened here only if closed and is left open, so the caller can keep
        /// issuing commands on it. With no matching rows an empty list is returned.
        /// </summary>
        private GenericQuestionToAnswerList GetEntryDoorSlabDefinitionQuestionsAnswers(SqlConnection oConn, int DefinitionID)
        {
            GenericQuestionToAnswerList QAList = new GenericQuestionToAnswerList();
            GenericQuestionToAnswer QA = null;

            SqlDataReader oReader = null;
            StringBuilder sb = new StringBuilder();

            try
            {
                if (oConn.State == ConnectionState.Closed) oConn.Open();

                sb.AppendLine("SELECT *");
                sb.AppendLine("FROM EntryDoorSlabDefinitionToAnswer");
                sb.Append("WHERE SlabDefinitionID = " + DefinitionID.ToString());

                oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader();
                while (oReader.Read())
                {
                    QA = new GenericQuestionToAnswer();
                    // Both IDs become Guids through their string form; a NULL column turns into an
                    // empty string, which the Guid constructor rejects with an exception.
                    QA.QuestionID = new Guid(oReader["QuestionID"].ToString());
                    QA.AnswerID = new Guid(oReader["AnswerID"].ToString());

                    QAList.Add(QA);
                }

            }
            finally
            {
                // Disposing the reader in finally frees the connection for the caller's next
                // command even when reading fails.
                DisposeReader(oReader);
            }

            return QAList;
        }


        /// <summary>
        /// Loads one slab definition by ID and resolves its call width and height GUIDs into full
        /// answer objects through GetCallSizeAnswer, on the same caller-owned connection. If
        /// several rows came back, the name and image fields reflect the last row, while the width
        /// and height GUIDs come from the first row, since they are read back at index 0 and 1.
        /// </summary>
        private EntryDoorSlabDefinitionData GetEntryDoorSlabDefinition(SqlConnection oConn, int DefinitionID)
        {
            EntryDoorSlabDefinitionData EDSDef = null;

            SqlDataReader oReader = null;
            StringBuilder sb = new StringBuilder();
            List<Guid> CallHeightAndWidthGuids = new List<Guid>();

            try
            {
                if (oConn.State == ConnectionState.Closed) oConn.Open();

                sb.AppendLine("SELECT *");
                sb.AppendLine("FROM EntryDoorSlabDefinitions WITH (NOLOCK)");
                sb.Append("WHERE ID = " + DefinitionID.ToString());

                oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader();
                while (oReader.Read())
                {
                    EDSDef = new EntryDoorSlabDefinitionData();
                    EDSDef.ID = (int)oReader["ID"];
                    EDSDef.Name = oReader["Name"].ToString();
                    EDSDef.ImageFileName = oReader["ImageFileName"].ToString();

                    // Width is appended before height, and that order is what index 0 and index 1
                    // rely on below.
                    CallHeightAndWidthGuids.Add(new Guid(oReader["CallWidth"].ToString()));
                    CallHeightAndWidthGuids.Add(new Guid(oReader["CallHeight"].ToString()));
                }
                // The reader is closed before the GetCallSizeAnswer calls because a SqlConnection
                // without multiple active result sets accepts no new command while a reader is
                // open; the finally call repeats the disposal for the error path.
                DisposeReader(oReader);

                EDSDef.CallWidth = GetCallSizeAnswer(oConn, CallHeightAndWidthGuids[0]);
                EDSDef.CallHeight = GetCallSizeAnswer(oConn, CallHeightAndWidthGuids[1]);
            }
            finally
            {
                DisposeReader(oReader);
            }

            return EDSDef;
        }


        #region Entry Door Glass
        /// <summary>
        /// Returns the first question assigned as main glass question (category 1) of an entry-door
        /// group, with its ID, display name and backend name. When the connection string fails
        /// validation or no row matches, a freshly constructed, unfilled object is returned rather
        /// than null.
        /// </summary>
        public GenericQuestionAnswerObject GetEntryDoorMainGlassQuestion(int GroupID)
        {
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            StringBuilder sb = new StringBuilder();

            GenericQuestionAnswerObject oQuestion = new GenericQuestionAnswerObject();

            if (!ValidPPConnectionString()) return oQuestion;

            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();

                sb.AppendLine("SELECT Q.QuestionID, Q.DisplayName, Q.BackendName");
                sb.AppendLine("FROM Questions Q WITH (NOLOCK)");
                sb.AppendLine("INNER JOIN EntryDoorQuestionAssignment E");
                sb.AppendLine("ON Q.QuestionID = E.QuestionID");
                sb.Append("WHERE E.Category = 1 AND E.IsMainGlassQuestion = 1");
                sb.AppendLine("AND E.GroupID = " + GroupID.ToString());

                oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader();
                while (oReader.Read())
                {
                    oQuestion = new GenericQuestionAnswerObject();
                    oQuestion.ID = new Guid(oReader["QuestionID"].ToString());
                    oQuestion.DisplayName = oReader["DisplayName"].ToString();
                    oQuestion.BackendName = oReader["BackendName"].ToString();
                    // Only the first row is used; any further assignments for the group are
                    // ignored.
                    break;
                }
            }
            finally
            {
                DisposeReader(oReader);
                DisposeConnection(oConn);
            }

            return oQuestion;
        }

        /// <summary>
        /// Same lookup as the method above but returning only the question ID; Guid.Empty signals
        /// either an invalid connection string or no assignment for the group.
        /// </summary>
        public Guid GetEntryDoorMainGlassQuestionID(int GroupID)
        {
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            StringBuilder sb = new StringBuilder();

            Guid QuestionID = System.Guid.Empty;

            if (!ValidPPConnectionString()) return QuestionID;

            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();

                sb.AppendLine("SELECT [QuestionID]");
                sb.AppendLine("FROM EntryDoorQuestionAssignment WITH (NOLOCK)");
                sb.Append("WHERE [Category] = 1 AND [IsMainGlassQuestion] = 1");
                sb.Append("AND [GroupID] = " + GroupID.ToString());

                oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader();
                while (oReader.Read())
                {
                    QuestionID = new Guid(oReader["QuestionID"].ToString());
                    break;
                }
            }
            finally
            {
                DisposeReader(oReader);
                DisposeConnection(oConn);
            }

            return QuestionID;
        }

        /// <summary>
        /// Finds the group's main glass question and returns that question's answers through
        /// GetGenericAnswers, reusing the one connection for both steps.
        /// </summary>
        public GenericQuestionAnswerObjectList GetEntryDoorMainGlassAnswers(int GroupID)
        {
            GenericQuestionAnswerObjectList oGFAnswerList = new GenericQuestionAnswerObjectList();

            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            StringBuilder sb = new StringBuilder();
            Guid MainGlassQuestionID = System.Guid.Empty;

            if (!ValidPPConnectionString()) return oGFAnswerList;

            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();

                sb.AppendLine("SELECT [QuestionID]");
                sb.AppendLine("FROM EntryDoorQuestionAssignment WITH (NOLOCK)");
                sb.Append("WHERE [Category] = 1 AND [IsMainGlassQuestion] = 1");
                sb.Append("AND [GroupID] = " + GroupID.ToString());

                oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader();
                while (oReader.Read())
                {
                    MainGlassQuestionID = new Guid(oReader["QuestionID"].ToString());
                    break;
                }

                // The reader must be closed before GetGenericAnswers runs its own command on this
                // connection.
                DisposeReader(oReader);

                // Without an assigned question no second query is made and the empty list created
                // above is returned.
                if (!Guid.Empty.Equals(MainGlassQuestionID))
                {
                    oGFAnswerList = GetGenericAnswers(oConn, MainGlassQuestionID);
                }
            }
            finally
            {
                DisposeReader(oReader);
                DisposeConnection(oConn);
            }

            return oGFAnswerList;
        }
        #endregion Entry Door Glass

        #region EntryDoorSlabGlassOffsetGroup
        /// <summary>
        /// Returns the group's glass offset groups sorted by name, each filled with its offsets,
        /// cases and daylight opening offsets. Header rows are read into the list first. Only after
        /// the reader is closed are the three child lists loaded for each group on the same
        /// connection, which costs three further calls per group.
        /// </summary>
        public EntryDoorSlabGlassOffsetGroupDataList GetEntryDoorSlabGlassOffsetGroups(int GroupID)
        {
            EntryDoorSlabGlassOffsetGroupDataList list = new EntryDoorSlabGlassOffsetGroupDataList();

            EntryDoorSlabGlassOffsetGroupData oGroup = null;
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            StringBuilder sb = new StringBuilder();

            if (!ValidPPConnectionString()) return list;

            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();

                sb.AppendLine("SELECT *");
                sb.AppendLine("FROM EntryDoorSlabGlassOffsetGroups WITH (NOLOCK)");
                sb.AppendLine("WHERE EntryDoorGroupID = " + GroupID.ToString());
                sb.Append("ORDER BY [Name]");

                oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader();
                while (oReader.Read())
                {
                    oGroup = new EntryDoorSlabGlassOffsetGroupData();
                    oGroup.ID = (int)oReader["ID"];
                    oGroup.Name = oReader["Name"].ToString();
                    oGroup.EntryDoorGroupID = (int)oReader["EntryDoorGroupID"];

                    list.Add(oGroup);
                }
                // The child loaders share this connection, so the reader has to be released before
                // the loop.
                DisposeReader(oReader);

                foreach (EntryDoorSlabGlassOffsetGroup oGrp in list)
                {
                    oGrp.Offsets = GetEntryDoorSlabGlassOffsetList(oConn, oGrp.ID);
                    oGrp.Cases = GetEntryDoorSlabGlassOffsetCaseList(oConn, oGrp.ID);
                    oGrp.DaylightOpeningOffsets = GetEntryDoorDaylightOpeningOffsetList(oConn, oGrp.ID);
                }
            }
            finally
            {
                DisposeConnection(oConn);
            }
            return list;
        }
        #endregion EntryDoorSlabGlassOffsetGroup
        /// <summary>
        /// Persists the editor's slab definitions in one batch. The list splits itself into
        /// definitions to delete and to save, and nothing is touched when both are empty. Existing
        /// rows for all affected IDs are loaded into three DataTables of one DataSet, changed in
        /// memory and written back through data adapters. New definitions carry negative
        /// placeholder IDs until their inserts return identities, which are then pushed into the
        /// answer and glass rows before those two tables are written.
        /// </summary>
        public void SaveEntryDoorSlabDefinitions(EntryDoorSlabDefinitionDataList List)
        {
            if (!ValidPPConnectionString()) return;
            DataSet oDB = new DataSet();
            DataTable oEDSDefTable = new DataTable();
            DataTable oEDSDefGlassTable = new DataTable();
            DataTable oEDSQATable = new DataTable();

            EntryDoorSlabDefinitionDataList oDeleteList;
            EntryDoorSlabDefinitionDataList oSaveList;

            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();

                oDeleteList = List.GetDefinitionsToDelete();
                oSaveList = List.GetDefinitionsToSave();

                if (oDeleteList.Count == 0 && oSaveList.Count == 0) return;

                // Builds an IN list from every affected ID; for example, IDs 3, 7 and -1 give "(3,
                // 7, -1)". Negative IDs of new definitions match no stored row, so only existing
                // rows are loaded.
                string sIDsToGet = string.Format("({0})", string.Join(", ", oDeleteList.Union(oSaveList).Select(item => string.Format("{0}", ((EntryDoorSlabDefinition)item).ID))));

                using (SqlDataAdapter oEDSDAdapter = new SqlDataAdapter("Select * from EntryDoorSlabDefinitions where ID in " + sIDsToGet, oConn))
                {
                    // AddWithKey brings each table's primary key into its DataTable, which the
                    // command builders below need in order to generate update and delete
                    // statements.
                    oEDSDAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    oEDSDAdapter.Fill(oEDSDefTable);

                    // The tables join a common DataSet so the RowUpdated handler can reach the
                    // child tables by name through e.Row.Table.DataSet.
                    oDB.Tables.Add(oEDSDefTable);

                    using (SqlDataAdapter oEDSGDAdapter = new SqlDataAdapter("Select * from EntryDoorSlabDefinitionToGlass where SlabDefinitionID in " + sIDsToGet, oConn))
                    {
                        oEDSGDAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        oEDSGDAdapter.Fill(oEDSDefGlassTable);

                        oDB.Tables.Add(oEDSDefGlassTable);

                        using (SqlDataAdapter oEDSQAAdapter = new SqlDataAdapter("Select * from EntryDoorSlabDefinitionToAnswer where SlabDefinitionID in " + sIDsToGet, oConn))
                        {
                            oEDSQAAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                            oEDSQAAdapter.Fill(oEDSQATable);

                            oDB.Tables.Add(oEDSQATable);

                            // The insert is written by hand so OUTPUT Inserted.* returns the new
                            // row, identity included; FirstReturnedRecord copies that record back
                            // into the DataRow, replacing the negative placeholder ID with the
                            // real one.
                            oEDSDAdapter.InsertCommand = new SqlCommand(
                                "INSERT INTO [EntryDoorSlabDefinitions] ([Name], [CallWidth], [CallHeight], [ImageFileName], [GroupID]) " +
                                "OUTPUT Inserted.* " +
                                "VALUES (@Name, @CallWidth, @CallHeight, @ImageFileName, @GroupID)");

                            oEDSDAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 255, "Name");
                            oEDSDAdapter.InsertCommand.Parameters.Add("@CallWidth", SqlDbType.UniqueIdentifier, 0, "CallWidth");
                            oEDSDAdapter.InsertCommand.Parameters.Add("@CallHeight", SqlDbType.UniqueIdentifier, 0, "CallHeight");
                            oEDSDAdapter.InsertCommand.Parameters.Add("@ImageFileName", SqlDbType.NVarChar, 255, "ImageFileName");
                            oEDSDAdapter.InsertCommand.Parameters.Add("@GroupID", SqlDbType.Int, 10, "GroupID");
                            oEDSDAdapter.InsertCommand.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord;

                            // Deletions are marked before saves run; a row only becomes Deleted
                            // here and is removed from the database when its adapter's Update
                            // runs.
                            foreach (EntryDoorSlabDefinitionData oItem in oDeleteList)
                            {
                                DeleteEntryDoorSlabDefinition(ref oEDSDefTable, oItem);
                            }

                            // Placeholders count down from -1, so each new definition in this
                            // batch gets a distinct negative ID that its answer and glass rows can
                            // point at. For example, two new items both arriving with ID -1 become
                            // -1 and -2. Items with an ID of zero or more keep it.
                            int nextId = -1;
                            foreach (EntryDoorSlabDefinitionData oItem in oSaveList)
                            {
                                if (oItem.ID < 0)
                                {
                                    oItem.ID = nextId;
                                    nextId--;
                                }
                                SaveEntryDoorSlabDefinition(ref oEDSDefTable, oItem);

                                // Answer and glass links are synced as a diff: pairs no longer on
                                // the item are marked deleted, pairs already stored are left
                                // alone, and only missing pairs are added.
                                DeleteEntryDoorSlabDefintionToAnswers(ref oEDSQATable, oItem);

                                foreach (GenericQuestionToAnswer oQA in oItem.QuestionsAnswers)
                                {
                                    SaveEntryDoorSlabDefinitionToAnswer(ref oEDSQATable, oItem.ID, oQA);
                                }

                                DeleteEntryDoorSlabDefinitionToGlass(ref oEDSDefGlassTable, oItem);

                                foreach (GenericQuestionToAnswer oQA in oItem.GlassQuestionsAnswers)
                                {
                                    SaveEntryDoorSlabDefinitionToGlass(ref oEDSDefGlassTable, oItem.ID, oQA);
                                }
                            }



                            // Each builder generates only the commands its adapter lacks, so the
                            // definitions adapter keeps the hand-written insert and gets generated
                            // update and delete statements.
                            using (SqlCommandBuilder oZENDETOBuilder = new SqlCommandBuilder(oEDSDAdapter))
                            using (SqlCommandBuilder oQACMDBuilder = new SqlCommandBuilder(oEDSGDAdapter))
                            using (SqlCommandBuilder oEDSGDBuilder = new SqlCommandBuilder(oEDSQAAdapter))
                            {
                                // Just before each definition insert, the row's placeholder ID is
                                // parked in the table's ExtendedProperties. A single slot is
                                // enough because the adapter sends rows one at a time and the
                                // RowUpdated handler reads it right after that same row.
                                oEDSDAdapter.RowUpdating += (s, ev) => { if (ev.StatementType == StatementType.Insert) ev.Row.Table.ExtendedProperties["PlaceholderID"] = ev.Row["ID"]; };
                                oEDSDAdapter.RowUpdated += new SqlRowUpdatedEventHandler(oEDSDAdapter_RowUpdated);

                                // Definitions must be written first: their inserts supply the
                                // identities that the handler copies into the glass and answer
                                // rows, so those tables are written afterwards with real
                                // SlabDefinitionID values.
                                oEDSDAdapter.Update(oEDSDefTable);
                                oEDSGDAdapter.Update(oEDSDefGlassTable);
                                oEDSQAAdapter.Update(oEDSQATable);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// After each definition insert, rewrites the SlabDefinitionID of the answer and glass rows
        /// that still hold the placeholder so they point at the new identity. For example, a
        /// definition saved as -2 and inserted as 57 moves every child row from -2 to 57.
        /// </summary>
        private void oEDSDAdapter_RowUpdated(object sender, SqlRowUpdatedEventArgs e)
        {
            if (e.StatementType == StatementType.Insert)
            {
                // The negative placeholder was recorded on the table just before the insert, and
                // the Current version now holds the database identity returned by the insert.
                object oldID = e.Row.Table.ExtendedProperties["PlaceholderID"];
                object newID = e.Row["ID", DataRowVersion.Current];

                UpdateForeignKey(e.Row.Table.DataSet.Tables["EntryDoorSlabDefinitionToAnswer"], "SlabDefinitionID", oldID, newID);
                UpdateForeignKey(e.Row.Table.DataSet.Tables["EntryDoorSlabDefinitionToGlass"], "SlabDefinitionID", oldID, newID);

                // AcceptChanges commits the refreshed values, identity included, as the row's
                // original version.
                e.Row.AcceptChanges();
            }
        }

        /// <summary>
        /// Sets foreignKeyName to newValue on every row whose value equals oldValue, using a
        /// DataTable.Select filter such as "SlabDefinitionID = -2". The old value is formatted
        /// straight into the filter text, so it has to be a plain number.
        /// </summary>
        private static void UpdateForeignKey(DataTable table, string foreignKeyName, object oldValue, object newValue)
        {
            foreach (DataRow oRow in
                table.Select(string.Format("{0} = {1}", foreignKeyName, oldValue)))
            {
                oRow[foreignKeyName] = newValue;
            }
        }

        /// <summary>
        /// Marks every row with the definition's ID as deleted; when no row is loaded for that ID,
        /// nothing happens.
        /// </summary>
        private void DeleteEntryDoorSlabDefinition(ref DataTable table, EntryDoorSlabDefinitionData Item)
        {
            DataRow[] oRArray = table.Select("ID = " + Item.ID.ToString());

            for (int iLoop = 0; iLoop < oRArray.Length; iLoop++)
            {
                oRArray[iLoop].Delete();
            }
        }

        /// <summary>
        /// Updates the loaded row with the item's ID in place. When no such row exists, as with
        /// each new definition carrying a negative placeholder, it adds a new one.
        /// </summary>
        private void SaveEntryDoorSlabDefinition(ref DataTable table, EntryDoorSlabDefinitionData Item)
        {
            DataRow[] oRArray = table.Select("ID = " + Item.ID.ToString());
            if (oRArray.Length > 0)
            {
                oRArray[0] = UpdateEntryDoorSlabDefRow(oRArray[0], Item);
            }
            else // Add if it doesn't exist in table.
            {
                DataRow oNewRow = table.NewRow();
                table.Rows.Add(UpdateEntryDoorSlabDefRow(oNewRow, Item));
                Item.ID = (int)oNewRow.ItemArray[0]; // Need this in order to add other tables rows.
            }
        }
        /// <summary>
        /// Copies the item's fields onto the row and returns that same row. The ID is written only
        /// for negative placeholders, since stored rows already hold their key from the load. Call
        /// sizes are stored as their answer GUIDs in string form.
        /// </summary>
        private DataRow UpdateEntryDoorSlabDefRow(DataRow updatedRow, EntryDoorSlabDefinitionData Item)
        {
            if (Item.ID < 0)
            {
                updatedRow["ID"] = Item.ID;
            }
            updatedRow["Name"] = Item.Name;
            updatedRow["CallWidth"] = Item.CallWidth.ID.ToString();
            updatedRow["CallHeight"] = Item.CallHeight.ID.ToString();
            updatedRow["ImageFileName"] = Item.ImageFileName;
            updatedRow["GroupID"] = Item.GroupID;

            return updatedRow;
        }

        /// <summary>
        /// Marks as deleted each stored answer link of the definition whose question/answer pair is
        /// no longer in the item's QuestionsAnswers. The pair is read by position from the second
        /// and third columns, so the table's column order matters here.
        /// </summary>
        private void DeleteEntryDoorSlabDefintionToAnswers(ref DataTable table, EntryDoorSlabDefinitionData Item)
        {
            DataRow[] delAnswersArr = table.Select("SlabDefinitionID = '" + Item.ID.ToString() + "'");
            for (int iLoop = 0; iLoop < delAnswersArr.Length; iLoop++)
            {
                DataRow row = delAnswersArr[iLoop];

                Guid QuestionID = (Guid)row.ItemArray.GetValue(1);
                Guid AnswerID = (Guid)row.ItemArray.GetValue(2);

                if (!Item.QuestionsAnswers.Contains(QuestionID, AnswerID))
                {
                    row.Delete();
                }
            }
        }

        /// <summary>
        /// Adds a link row only when no row with the same definition, question and answer exists
        /// yet. Repeated pairs in the item's list therefore give one row, and stored pairs are not
        /// rewritten.
        /// </summary>
        private void SaveEntryDoorSlabDefinitionToAnswer(ref DataTable table, int DefinitionID, GenericQuestionToAnswer QA)
        {
            DataRow[] oRArray = table.Select("SlabDefinitionID = '" + DefinitionID.ToString() + "' and QuestionID = '" + QA.QuestionID.ToString() + "' and AnswerID = '" + QA.AnswerID.ToString() + "'");
            if (oRArray.Length == 0)
            {
                DataRow oNewRow = table.NewRow();
                oNewRow["SlabDefinitionID"] = DefinitionID;
                oNewRow["QuestionID"] = QA.QuestionID.ToString();
                oNewRow["AnswerID"] = QA.AnswerID.ToString();
                table.Rows.Add(oNewRow);
            }
        }

        #region Entry Door Slab Glass
        /// <summary>
        /// Same diff as for answers, against GlassQuestionsAnswers: stored glass links whose pair,
        /// taken by position from the second and third columns, is no longer on the definition are
        /// marked deleted.
        /// </summary>
        private void DeleteEntryDoorSlabDefinitionToGlass(ref DataTable table, EntryDoorSlabDefinitionData Definition)
        {
            DataRow[] delAnswersArr = table.Select("SlabDefinitionID = '" + Definition.ID.ToString() + "'");
            for (int iLoop = 0; iLoop < delAnswersArr.Length; iLoop++)
            {
                DataRow row = delAnswersArr[iLoop];

                Guid QuestionID = (Guid)row.ItemArray.GetValue(1);
                Guid AnswerID = (Guid)row.ItemArray.GetValue(2);

                if (!Definition.GlassQuestionsAnswers.Contains(QuestionID, AnswerID))
                {
                    row.Delete();
                }
            }
        }
        /// <summary>
        /// Adds a glass link for the pair unless one already exists; the item's QuestionID and
        /// AnswerID go to GlassQuestionID and GlassAnswerID.
        /// </summary>
        private void SaveEntryDoorSlabDefinitionToGlass(ref DataTable table, int DefinitionID, GenericQuestionToAnswer QA)
        {
            DataRow[] oRArray = table.Select("SlabDefinitionID = '" + DefinitionID.ToString() + "' and GlassQuestionID = '" + QA.QuestionID.ToString() + "' and GlassAnswerID = '" + QA.AnswerID.ToString() + "'");
            if (oRArray.Length == 0)
            {
                DataRow oNewRow = table.NewRow();
                oNewRow["SlabDefinitionID"] = DefinitionID;
                oNewRow["GlassQuestionID"] = QA.QuestionID.ToString();
                oNewRow["GlassAnswerID"] = QA.AnswerID.ToString();
                table.Rows.Add(oNewRow);
            }
        }
        #endregion Entry Door Slab Glass

        #region Entry Door Call Sizes

        /// <summary>
        /// Builds two call-size entries, one for doors and one for sidelites, listing the distinct
        /// width and height answers of the call-size groups assigned to each. Answer IDs are first
        /// gathered into four buckets and then resolved through GetAllGenericCallSizeAnswers. When
        /// the connection string is invalid, both entries are still returned, empty.
        /// </summary>
        public EntryDoorCallSizeDataList GetEntryDoorCallSizes()
        {
            EntryDoorCallSizeDataList CallSizeList = new EntryDoorCallSizeDataList();
            CallSizeList.Add(new EntryDoorCallSizeData(EntryDoorCallSizeFilterLevel.Door));
            CallSizeList.Add(new EntryDoorCallSizeData(EntryDoorCallSizeFilterLevel.Sidelite));

            EntryDoorCallSizeData tmp;
            StringBuilder sb = new StringBuilder();
            var EntryDoorCallSizeCollections = new Dictionary<string, List<Guid>>();

            if (!ValidPPConnectionString()) return CallSizeList;


            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();

                sb.AppendLine("SELECT DISTINCT WCSG.AssignedEntryDoor, WCSG.AssignedEntryDoorSidelite,");
                sb.AppendLine("WCSA.CallWidthAnswerID, WCSA.CallHeightAnswerID");
                sb.AppendLine("FROM WindowCallSizeGroups WCSG WITH (NOLOCK)");
                sb.AppendLine("INNER JOIN WindowCallSizeGroupToShortDescription SD");
                sb.AppendLine("ON WCSG.[ID] = SD.GroupID");
                sb.AppendLine("INNER JOIN WindowCallSizeAnswers WCSA");
                sb.AppendLine("ON SD.ShortDesc = WCSA.ShortDescription");
                // A group with both flags set is read once, and its sizes go into both the door
                // and the sidelite buckets.
                sb.AppendLine("WHERE WCSG.AssignedEntryDoor = 1");
                sb.AppendLine("OR WCSG.AssignedEntryDoorSidelite = 1");

                EntryDoorCallSizeCollections.Add("DoorWidths", new List<Guid>());
                EntryDoorCallSizeCollections.Add("DoorHeights", new List<Guid>());
                EntryDoorCallSizeCollections.Add("SideliteWidths", new List<Guid>());
                EntryDoorCallSizeCollections.Add("SideliteHeights", new List<Guid>());

                using (SqlDataReader oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        Guid CallWidthAnswerID = new Guid(oReader["CallWidthAnswerID"].ToString());
                        Guid CallHeightAnswerID = new Guid(oReader["CallHeightAnswerID"].ToString());

                        // Flags are checked for DBNull first, then parsed from their text; a bit
                        // column's ToString gives "True" or "False", which bool.Parse accepts.
                        if ((oReader["AssignedEntryDoor"] != DBNull.Value) && bool.Parse(oReader["AssignedEntryDoor"].ToString()))
                        {
                            EntryDoorCallSizeCollections["DoorWidths"].Add(CallWidthAnswerID);
                            EntryDoorCallSizeCollections["DoorHeights"].Add(CallHeightAnswerID);
                        }

                        if ((oReader["AssignedEntryDoorSidelite"] != DBNull.Value) && (bool.Parse(oReader["AssignedEntryDoorSidelite"].ToString())))
                        {
                            EntryDoorCallSizeCollections["SideliteWidths"].Add(CallWidthAnswerID);
                            EntryDoorCallSizeCollections["SideliteHeights"].Add(CallHeightAnswerID);
                        }
                    }
                }
                List<Guid> tried = null;
                List<Guid> triedSidelite = null;

                Dictionary<Guid, GenericQuestionAnswerObject> lookup = GetAllGenericCallSizeAnswers(oConn);

                GenericQuestionAnswerObject value;

                foreach (KeyValuePair<string, List<Guid>> kvp in EntryDoorCallSizeCollections)
                {
                    // The bucket key picks the target entry: "DoorWidths" and "DoorHeights"
                    // contain "Door" and map to the door entry, while both sidelite keys do not
                    // and map to the sidelite entry.
                    tmp = CallSizeList.GetByFilterLevel(kvp.Key.Contains("Door") ? EntryDoorCallSizeFilterLevel.Door : EntryDoorCallSizeFilterLevel.Sidelite);

                    // Both seen-lists restart for each bucket, so duplicates are removed only
                    // within one bucket; tried serves width buckets and triedSidelite serves
                    // height buckets.
                    tried = new List<Guid>();
                    triedSidelite = new List<Guid>();

                    foreach (Guid item in kvp.Value)
                    {
                        if (kvp.Key.Contains("Widths"))
                        {
                            if (!tried.Contains(item))
                            {
                                // An answer ID missing from the lookup still adds an empty object,
                                // so each distinct ID in the bucket yields one entry.
                                if (!lookup.TryGetValue(item, out value))
                                {
                                    value = new GenericQuestionAnswerObject();
                                }
                                tmp.CallWidths.Add(value);
                                tried.Add(item);
                            }
                        }
                        else if (kvp.Key.Contains("Heights"))
                        {
                            if (!triedSidelite.Contains(item))
                            {
                                if (!lookup.TryGetValue(item, out value))
                                {
                                    value = new GenericQuestionAnswerObject();
                                }
                                tmp.CallHeights.Add(value);
                                triedSidelite.Add(item);
                            }
                        }

                    }
                }
            }

            return CallSizeList;
        }

        /// <summary>
        /// Works like GetEntryDoorCallSizes but keys the sizes by the entry-door group linked to
        /// each call-size group, giving one call-size entry per group. Bucket keys take the form
        /// "group:Widths" and "group:Heights", so group 12 uses "12:Widths" and "12:Heights".
        /// </summary>
        public EntryDoorCallSizeDataList GetEntryDoorCallSizesForGroups()
        {
            EntryDoorCallSizeDataList CallSizeList = new EntryDoorCallSizeDataList();

            EntryDoorCallSizeData tmp;
            StringBuilder sb = new StringBuilder();
            var EntryDoorCallSizeCollections = new Dictionary<string, List<Guid>>();

            if (!ValidPPConnectionString()) return CallSizeList;


            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();


                sb.AppendLine("SELECT DISTINCT EGCG.EDSGroupID,");
                sb.AppendLine("WCSA.CallWidthAnswerID, WCSA.CallHeightAnswerID");
                sb.AppendLine("FROM WindowCallSizeGroups WCSG WITH (NOLOCK)");
                sb.AppendLine("INNER JOIN WindowCallSizeGroupToShortDescription SD");
                sb.AppendLine("ON WCSG.[ID] = SD.GroupID");
                sb.AppendLine("INNER JOIN WindowCallSizeAnswers WCSA");
                sb.AppendLine("ON SD.ShortDesc = WCSA.ShortDescription");
                sb.AppendLine("INNER JOIN EntryDoorGroupToCallSizeGroup EGCG");
                sb.AppendLine("on EGCG.CallSizeGroupID = WCSG.ID");

                using (SqlDataReader oReader = new SqlCommand(sb.ToString(), oConn).ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        String widthKey, heightKey;
                        int callGroupId = 0;

                        // Rows whose EDSGroupID does not parse as an integer are skipped,
                        // including NULL, which becomes an empty string.
                        if (Int32.TryParse(oReader["EDSGroupID"].ToString(), out callGroupId))
                        {

                            widthKey = callGroupId.ToString() + ":Widths";
                            heightKey = callGroupId.ToString() + ":Heights";

                            // A group's entry is created together with its width bucket the first
                            // time the group is seen, so GetByGroupID below finds one entry for
                            // every bucket.
                            if (!EntryDoorCallSizeCollections.ContainsKey(widthKey))
                            {
                                EntryDoorCallSizeCollections.Add(widthKey, new List<Guid>());
                                CallSizeList.Add(new EntryDoorCallSizeData(callGroupId));
                            }

                            if (!EntryDoorCallSizeCollections.ContainsKey(heightKey))
                            {
                                EntryDoorCallSizeCollections.Add(heightKey, new List<Guid>());
                            }

                            Guid CallWidthAnswerID = new Guid(oReader["CallWidthAnswerID"].ToString());
                            Guid CallHeightAnswerID = new Guid(oReader["CallHeightAnswerID"].ToString());

                            EntryDoorCallSizeCollections[widthKey].Add(CallWidthAnswerID);
                            EntryDoorCallSizeCollections[heightKey].Add(CallHeightAnswerID);
                        }
                    }
                }
                List<Guid> tried = null;
                List<Guid> triedSidelite = null;

                Dictionary<Guid, GenericQuestionAnswerObject> lookup = GetAllGenericCallSizeAnswers(oConn);

                int groupId = 0;
                GenericQuestionAnswerObject value;
                foreach (KeyValuePair<string, List<Guid>> kvp in EntryDoorCallSizeCollections)
                {
                    // The group is recovered from the key text before the colon; for example,
                    // "12:Heights" gives 12.
                    groupId = int.Parse(kvp.Key.Substring(0, kvp.Key.IndexOf(":")));
                    tmp = CallSizeList.GetByGroupID(groupId);

                    tried = new List<Guid>();
                    triedSidelite = new List<Guid>();

                    foreach (Guid item in kvp.Value)
                    {
                        if (kvp.Key.Contains("Widths"))
                        {
                            if (!tried.Contains(item))
                            {
                                if (!lookup.TryGetValue(item, out value))
                                {
                                    value = new GenericQuestionAnswerObject();
                                }
                                tmp.CallWidths.Add(value);
                                tried.Add(item);
                            }
                        }
                        else if (kvp.Key.Contains("Heights"))
                        {
                            if (!triedSidelite.Contains(item))
                            {
                                if (!lookup.TryGetValue(item, out value))
                                {
                                    value = new GenericQuestionAnswerObject();
                                }
                                tmp.CallHeights.Add(value);
                                triedSidelite.Add(item);
                            }
                        }

                    }
                }
            }

            return CallSizeList;
        }

        /// <summary>
        /// Loads every dimension answer used as a call width or call height into a dictionary keyed
        /// by answer ID. The display name gets the numeric value appended in the current culture's
        /// format, so a name X with FloatValue 35.5 becomes "X 35.5". The backend name is set to
        /// the same text. Dictionary.Add throws if the same AnswerID comes back twice.
        /// </summary>
        private Dictionary<Guid, GenericQuestionAnswerObject> GetAllGenericCallSizeAnswers(SqlConnection conn)
        {
            var retVal = new Dictionary<Guid, GenericQuestionAnswerObject>();

            using (var command = conn.CreateCommand())
            {
                command.CommandText = @"SELECT a.AnswerID, a.DisplayName, a.FloatValue from WindowDimensionAnswers a where a.AnswerID in (select cw.CallWidthAnswerID from WindowCallSizeAnswers cw) or a.AnswerID in (select ch.CallHeightAnswerID from WindowCallSizeAnswers ch)";

                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var callSize = new GenericQuestionAnswerObject();
                        callSize.ID = new Guid(reader["AnswerID"].ToString());
                        callSize.FloatValue = (float)Convert.ToDouble(reader["FloatValue"]);
                        callSize.DisplayName = $"{reader["DisplayName"].ToString()} {callSize.FloatValue}";
                        callSize.BackendName = callSize.DisplayName;
                        retVal.Add(callSize.ID, callSize);
                    }
                }
            }

            return retVal;
        }
        #endregion Entry Door Call Sizes
    }
}
