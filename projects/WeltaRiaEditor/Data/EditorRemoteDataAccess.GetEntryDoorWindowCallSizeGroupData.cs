/*
 * Reads and writes entry door setup data through the database named by m_sPPlusConnectionString:
 * call size group flags with their door group links, question assignments per group, glass
 * definitions with their answers and images, and slab definitions. Every public method first
 * checks ValidPPConnectionString; when that fails, reads return an empty list and saves return
 * without touching the database. Reads map rows into list types, either folding joined rows into
 * one item per ID or running child queries per parent on the same connection after the parent
 * reader is closed. Saves replace rather than compare: existing rows for a parent or group are
 * deleted and the current ones inserted. Private helpers that take a connection reopen it only
 * when it is closed and do not dispose it, so the caller owns its lifetime.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Globalization;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Builds one item per call size group from a left join that yields one row per linked door
        /// group, or a single row with a null EDSGroupID for a group with no links. For example,
        /// group 7 linked to door groups 3 and 5 arrives as two rows and becomes one item whose
        /// AssignedEntryDoorGroups holds 3 and 5.
        /// </summary>
        public EntryDoorWindowCallSizeGroupDataList GetEntryDoorWindowCallSizeGroupData()
        {
            EntryDoorWindowCallSizeGroupDataList data = new EntryDoorWindowCallSizeGroupDataList();
            EntryDoorWindowCallSizeGroupData item = null;
            if (!ValidPPConnectionString())
                return data;

            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();
                using (SqlCommand main = connection.CreateCommand())
                {
                    main.CommandText = @"
                        SELECT WindowCallSizeGroups.ID, WindowCallSizeGroups.Name, WindowCallSizeGroups.AssignedEntryDoor, WindowCallSizeGroups.AssignedEntryDoorSidelite, EntryDoorGroupToCallSizeGroup.EDSGroupID
                        FROM WindowCallSizeGroups WITH (NOLOCK) 
                        LEFT JOIN EntryDoorGroupToCallSizeGroup WITH (NOLOCK) 
                            ON WindowCallSizeGroups.ID = EntryDoorGroupToCallSizeGroup.CallSizeGroupID";

                    using (SqlDataReader dr = main.ExecuteReader())
                    {
                        while (dr.Read())
                        {

                            int id = (int)dr["ID"];
                            // Items are found by ID rather than by comparing with the previous
                            // row, so the query needs no ORDER BY: rows for the same group may
                            // arrive in any order and still land on one item. A null result is
                            // treated as a group not seen yet.
                            item = data.GetByID(id);
                            if (item == null)
                            {
                                item = new EntryDoorWindowCallSizeGroupData();
                                item.ID = id;
                                // Name is cast directly, so the column is expected to hold a value
                                // on every row; only the two flags have a fallback for DBNull.
                                item.Name = (string)dr["Name"];
                                item.AssignedEntryDoor = dr["AssignedEntryDoor"] != DBNull.Value ? (bool)dr["AssignedEntryDoor"] : false;
                                item.AssignedEntryDoorSidelite = dr["AssignedEntryDoorSidelite"] != DBNull.Value ? (bool)dr["AssignedEntryDoorSidelite"] : false;
                                data.Add(item);
                            }
                            // This runs for repeat rows as well as the first row of a group. That
                            // is how the second and later links of a group are added to the item
                            // created earlier.
                            if (dr["EDSGroupID"] != DBNull.Value)
                            {
                                item.AssignedEntryDoorGroups.Add((int)dr["EDSGroupID"]);
                            }
                        }
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Builds the statements for every item into one batch and sends it as a single command on
        /// a new connection. No connection is opened when the batch is empty.
        /// </summary>
        public void SaveEntryDoorWindowCallSizeGroupData(EntryDoorWindowCallSizeGroupDataList List)
        {
            if (!ValidPPConnectionString())
                return;

            // If the list is empty, the batch text is empty and nothing is executed.
            StringBuilder query = new StringBuilder();
            foreach (EntryDoorWindowCallSizeGroupData item in List)
            {
                SaveEntryDoorWindowCallSizeGroupData(query, item);
            }
            if (query.Length == 0)
                return;

            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                using (SqlCommand oSqlCmd = oConn.CreateCommand())
                {
                    oConn.Open();
                    oSqlCmd.CommandText = query.ToString();
                    oSqlCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Appends three steps for one item, in order: update its two flags, delete all of its door
        /// group links, then insert one link row per entry in AssignedEntryDoorGroups. Because the
        /// delete comes before the inserts, the stored links end up equal to the in-memory list. An
        /// empty list leaves the group with no links. For item 7 with groups 3 and 5, this appends
        /// the UPDATE with WHERE [ID] = 7, the DELETE with WHERE [CallSizeGroupID] = 7, then VALUES
        /// (3, 7) and VALUES (5, 7).
        /// </summary>
        private void SaveEntryDoorWindowCallSizeGroupData(StringBuilder query, EntryDoorWindowCallSizeGroupData item)
        {
            query.AppendLine("UPDATE WindowCallSizeGroups");
            // Each flag is written into the SET clause through ToBit, in the order
            // AssignedEntryDoor, then AssignedEntryDoorSidelite.
            query.AppendFormat("SET [AssignedEntryDoor] = {0}, [AssignedEntryDoorSidelite] = {1}", item.AssignedEntryDoor.ToBit(), item.AssignedEntryDoorSidelite.ToBit()).AppendLine();
            query.AppendFormat("WHERE [ID] = {0}", item.ID).AppendLine();
            query.AppendLine();

            query.AppendLine("DELETE FROM EntryDoorGroupToCallSizeGroup");
            query.AppendFormat("WHERE [CallSizeGroupID] = {0}", item.ID).AppendLine();
            foreach (int assignedEntryDoorGroup in item.AssignedEntryDoorGroups)
            {
                query.AppendLine("INSERT INTO EntryDoorGroupToCallSizeGroup ([EDSGroupID], [CallSizeGroupID])");
                query.AppendFormat("VALUES ({0}, {1})", assignedEntryDoorGroup, item.ID).AppendLine();
            }
            // The blank line only separates one item's statements from the next item's in the
            // batch text.
            query.AppendLine();
        }

        /// <summary>
        /// Returns the assignments of one group in DefinitionOrder, because the query sorts on that
        /// column.
        /// </summary>
        public EntryDoorQuestionAssignmentList GetEntryDoorQuestionAssignments(int GroupID)
        {

            EntryDoorQuestionAssignmentList optionDataList = new EntryDoorQuestionAssignmentList();
            EntryDoorQuestionAssignment optionDataItem = null;
            StringBuilder sSQL = new StringBuilder();

            if (!ValidPPConnectionString())
                return optionDataList;

            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();

                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorQuestionAssignment WITH (NOLOCK)");
                // GroupID is an int, so formatting it into the text gives plain digits, for
                // example WHERE GroupID = 12.
                sSQL.AppendFormat("WHERE GroupID = {0}", GroupID).AppendLine();
                sSQL.Append("ORDER BY [DefinitionOrder]");

                using (SqlCommand oSqlCmd = new SqlCommand(sSQL.ToString(), oConn))
                {
                    using (SqlDataReader oDataReader = oSqlCmd.ExecuteReader())
                    {
                        while (oDataReader.Read())
                        {
                            optionDataItem = new EntryDoorQuestionAssignment();
                            // The value goes through its string form, so this works whether the
                            // column comes back as a Guid or as text holding one.
                            optionDataItem.QuestionID = new Guid(oDataReader["QuestionID"].ToString());
                            // The stored integer is cast straight to the enum. A number with no
                            // named member still converts and keeps its numeric value.
                            optionDataItem.Category = (EntryDoorQuestionCategories)(int)oDataReader["Category"];
                            optionDataItem.MainGlassQuestion = oDataReader["IsMainGlassQuestion"] != DBNull.Value ? (bool)oDataReader["IsMainGlassQuestion"] : false;
                            optionDataItem.FilterOrder = (int)oDataReader["FilterOrder"];
                            optionDataItem.DefinitionOrder = (int)oDataReader["DefinitionOrder"];
                            optionDataList.Add(optionDataItem);
                        }
                    }
                }
            }
            return optionDataList;
        }

        /// <summary>
        /// Replaces the whole set of assignments for a group on one connection. The steps run in a
        /// fixed order: delete all rows for the group, insert each list item through a stored
        /// procedure, then run the cleanup procedure.
        /// </summary>
        public void SaveEntryDoorQuestionAssignments(EntryDoorQuestionAssignmentList List, int GroupID)
        {
            if (!ValidPPConnectionString())
                return;

            using (SqlConnection oConn = new SqlConnection(m_sPPlusConnectionString))
            {
                oConn.Open();

                // Clearing first means an empty list leaves the group with no assignments. The
                // cleanup step still runs afterwards.
                ClearEntryDoorQuestionAssignments(oConn, GroupID);

                foreach (EntryDoorQuestionAssignment item in List)
                {
                    SaveEntryDoorQuestionAssignment(oConn, item, GroupID);
                }

                // Runs only after all inserts, so the procedure sees the group's final set of
                // rows.
                CleanUpEntryDoorQuestionAssignment(oConn, GroupID);
            }
        }

        private void ClearEntryDoorQuestionAssignments(SqlConnection oConn, int GroupID)
        {
            StringBuilder sSQL = new StringBuilder();
            sSQL.AppendLine("DELETE FROM EntryDoorQuestionAssignment");
            sSQL.AppendFormat("WHERE GroupID = {0}", GroupID);

            // The caller has already opened the connection, so this open happens only if the
            // helper is reached with a closed one.
            if (oConn.State == ConnectionState.Closed)
                oConn.Open();

            using (SqlCommand oSqlCmd = new SqlCommand(sSQL.ToString(), oConn))
            {
                oSqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Sends all fields as typed parameters. Category goes as its integer value, matching the
        /// int cast used when reading.
        /// </summary>
        private void SaveEntryDoorQuestionAssignment(SqlConnection oConn, EntryDoorQuestionAssignment item, int GroupID)
        {
            if (oConn.State == ConnectionState.Closed)
                oConn.Open();

            using (SqlCommand oSqlCmd = new SqlCommand("AddEntryDoorQuestionAssignment", oConn))
            {
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@QuestionID", item.QuestionID);
                oSqlCmd.Parameters.AddWithValue("@Category", (int)item.Category);
                oSqlCmd.Parameters.AddWithValue("@IsMainGlassQuestion", item.MainGlassQuestion);
                oSqlCmd.Parameters.AddWithValue("@FilterOrder", item.FilterOrder);
                oSqlCmd.Parameters.AddWithValue("@DefinitionOrder", item.DefinitionOrder);
                oSqlCmd.Parameters.AddWithValue("@GroupID", GroupID);
                oSqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Calls the cleanup stored procedure for one group. Its effect lies in the procedure, so
        /// this method only passes the group ID.
        /// </summary>
        private void CleanUpEntryDoorQuestionAssignment(SqlConnection oConn, int GroupID)
        {
            if (oConn.State == ConnectionState.Closed)
                oConn.Open();

            using (SqlCommand oSqlCmd = new SqlCommand("CleanUpEntryDoorQuestionAssignment", oConn))
            {
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@GroupID", GroupID);
                oSqlCmd.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// This only changes Float and Integer questions. A default answer that parses with
        /// invariant culture is written back through float.ToString() with invariant culture.
        /// For example, "1.50" becomes "1.5" whatever the current culture. Answers that do not
        /// parse are left as they are.
        /// </summary>
        private void ConvertDefaultAnswers(FullQuestion question)
        {
            // Questions of any other type are left untouched, even when their answers look
            // numeric.
            if (question.QuestionType == QuestionTypes.Float || question.QuestionType == QuestionTypes.Integer)
            {
                float oTmp;
                foreach (QuestionAssignment qa in question.Assignments)
                {
                    // NumberStyles.Float accepts a sign, a decimal point, an exponent and
                    // surrounding whitespace, but no thousands separator. For example, "1,000"
                    // fails and stays as it is. On an Integer question, "3.0" parses and is
                    // written back as "3".
                    if (float.TryParse(qa.DefaultAnswer, System.Globalization.NumberStyles.Float, CultureInfo.InvariantCulture, out oTmp))
                    {
                        qa.DefaultAnswer = oTmp.ToString(CultureInfo.InvariantCulture);
                    }
                }
            }
        }

        /// <summary>
        /// Loads the glass definitions of a group, then fills each definition's answers and images
        /// with one query per definition on the same connection. For N definitions that makes 1 +
        /// 2N queries.
        /// </summary>
        public EntryDoorGlassDefinitionDataList GetEntryDoorGlassDefinitions(int GroupID)
        {
            EntryDoorGlassDefinitionDataList DefList = new EntryDoorGlassDefinitionDataList();
            EntryDoorGlassDefinitionData DefItem = null;
            SqlConnection oConn = null;
            SqlDataReader oDataReader = null;
            StringBuilder sSQL = new StringBuilder();

            if (!ValidPPConnectionString())
                return DefList;

            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();

                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorGlassDefinitions WITH (NOLOCK)");
                sSQL.AppendLine("WHERE GroupID = " + GroupID.ToString());

                // The reader is opened without an explicit CommandBehavior, so it keeps the
                // connection busy until DisposeReader is called.
                oDataReader = new SqlCommand(sSQL.ToString(), oConn).ExecuteReader();

                while (oDataReader.Read())
                {
                    DefItem = new EntryDoorGlassDefinitionData();
                    DefItem.ID = (int)oDataReader["ID"];
                    // Name goes through ToString, so a null Name reads as an empty string instead
                    // of failing.
                    DefItem.Name = oDataReader["Name"].ToString();
                    DefItem.GroupID = (int)oDataReader["GroupID"];
                    DefItem.GlassObject = oDataReader["GlassObject"] != DBNull.Value ? (bool)oDataReader["GlassObject"] : false;
                    DefList.Add(DefItem);
                }
                // The definition reader has to be closed before the loop below. A connection
                // without multiple active result sets allows only one open reader, so the child
                // queries would fail while this one is still open.
                this.DisposeReader(oDataReader);

                foreach (EntryDoorGlassDefinitionData def in DefList)
                {
                    def.QuestionsAnswers = GetEntryDoorGlassDefinitionQuestionsAnswers(oConn, def.ID);
                    def.Images = GetEntryDoorGlassDefinitionImages(oConn, def.ID);
                }
            }
            finally
            {
                // Runs whether or not a query throws, so the connection opened above is passed to
                // DisposeConnection on every path out of the try block.
                this.DisposeConnection(oConn);
            }

            return DefList;
        }

        /// <summary>
        /// Reads the question and answer ID pairs linked to one glass definition. It uses the
        /// caller's connection and closes only its own reader in the finally block.
        /// </summary>
        private GenericQuestionToAnswerList GetEntryDoorGlassDefinitionQuestionsAnswers(SqlConnection oConn, int DefinitionID)
        {
            GenericQuestionToAnswerList list = new GenericQuestionToAnswerList();
            GenericQuestionToAnswer item;
            SqlDataReader oDataReader = null;
            StringBuilder sSQL = new StringBuilder();

            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();

                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorGlassDefinitionToAnswer");
                sSQL.Append("WHERE GlassDefinitionID = " + DefinitionID.ToString());
                oDataReader = new SqlCommand(sSQL.ToString(), oConn).ExecuteReader();

                while (oDataReader.Read())
                {
                    item = new GenericQuestionToAnswer();
                    item.QuestionID = new Guid(oDataReader["QuestionID"].ToString());
                    item.AnswerID = new Guid(oDataReader["AnswerID"].ToString());
                    list.Add(item);
                }
            }
            finally
            {
                this.DisposeReader(oDataReader);
            }
            return list;
        }

        /// <summary>
        /// Reads the image rows of one glass definition. DefinitionID is copied from the argument
        /// rather than read from the row.
        /// </summary>
        private EntryDoorGlassDefinitionImageList GetEntryDoorGlassDefinitionImages(SqlConnection oConn, int DefinitionID)
        {
            EntryDoorGlassDefinitionImageList list = new EntryDoorGlassDefinitionImageList();
            EntryDoorGlassDefinitionImage item;
            SqlDataReader oDataReader = null;
            StringBuilder sSQL = new StringBuilder();

            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();


                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorGlassDefinitionToImage");
                sSQL.Append("WHERE GlassDefinitionID = " + DefinitionID.ToString());
                oDataReader = new SqlCommand(sSQL.ToString(), oConn).ExecuteReader();

                while (oDataReader.Read())
                {
                    item = new EntryDoorGlassDefinitionImage();
                    item.DefinitionID = DefinitionID;
                    // Height, Width and ImageIndex go through a string and back. Both ToString and
                    // Parse use the current culture, so the round trip agrees with itself. A null
                    // value becomes an empty string, which makes Parse throw a FormatException.
                    item.Height = float.Parse(oDataReader["Height"].ToString());
                    item.ImageFileName = oDataReader["ImageFileName"].ToString();
                    item.Index = int.Parse(oDataReader["ImageIndex"].ToString());
                    item.Width = float.Parse(oDataReader["Width"].ToString());
                    list.Add(item);
                }
            }
            finally
            {
                this.DisposeReader(oDataReader);
            }
            return list;
        }

        /// <summary>
        /// Processes deletions before saves, all on one connection that is disposed in the finally
        /// block. There is no explicit transaction, so each procedure call takes effect as it runs.
        /// </summary>
        public void SaveEntryDoorGlassDefinitions(EntryDoorGlassDefinitionDataList List)
        {
            if (!ValidPPConnectionString())
                return;

            SqlConnection oConn = null;
            try
            {
                oConn = new SqlConnection(m_sPPlusConnectionString);
                oConn.Open();

                foreach (EntryDoorGlassDefinitionData def in List.GetDefinitionsToDelete())
                {
                    this.DeleteEntryDoorGlassDefinition(oConn, def);
                }

                foreach (EntryDoorGlassDefinitionData def in List.GetDefinitionsToSave())
                {
                    // This save has to come first. It stores the ID returned by the procedure into
                    // def.ID, and the deletes and inserts below key their child rows on that ID.
                    this.SaveEntryDoorGlassDefinition(oConn, def);
                    // The definition's answer links are deleted and then re-added from
                    // QuestionsAnswers, so the stored set matches the list. The same is done for
                    // images below.
                    this.DeleteEntryDoorGlassDefintionToAnswers(oConn, def);
                    foreach (GenericQuestionToAnswer QA in def.QuestionsAnswers)
                    {
                        this.SaveEntryDoorGlassDefinitionToAnswer(oConn, def.ID, QA);
                    }

                    this.DeleteEntryDoorGlassDefinitionToImages(oConn, def);
                    foreach (EntryDoorGlassDefinitionImage image in def.Images)
                    {
                        // An image with a blank or whitespace-only file name is saved only for a
                        // definition marked GlassObject. For example, an ImageFileName of "  " is
                        // skipped on an ordinary definition but kept when GlassObject is true.
                        // ImageFileName must not be null, because Trim is called on it.
                        if (!string.IsNullOrEmpty(image.ImageFileName.Trim()) || def.GlassObject)
                        {
                            this.SaveEntryDoorGlassDefinitionToImage(oConn, def.ID, image);
                        }
                    }
                }
            }
            finally
            {
                this.DisposeConnection(oConn);
            }
        }

        /// <summary>
        /// Deletes one definition through its stored procedure, keyed on Definition.ID. The command
        /// is released in the finally block even if the call throws.
        /// </summary>
        private void DeleteEntryDoorGlassDefinition(SqlConnection oConn, EntryDoorGlassDefinitionData Definition)
        {
            SqlCommand oSqlCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();
                oSqlCmd = new SqlCommand("DeleteEntryDoorGlassDefinitions", oConn);
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@ID", Definition.ID);
                oSqlCmd.ExecuteNonQuery();
            }
            finally
            {
                this.DisposeCommand(oSqlCmd);
            }
        }

        /// <summary>
        /// Inserts or updates one definition through a stored procedure and writes the resulting ID
        /// back into the object.
        /// </summary>
        private void SaveEntryDoorGlassDefinition(SqlConnection oConn, EntryDoorGlassDefinitionData Definition)
        {
            if (oConn.State == ConnectionState.Closed)
                oConn.Open();

            using (SqlCommand oSqlCmd = new SqlCommand("AddEditEntryDoorGlassDefinition", oConn))
            {
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@ID", Definition.ID);
                oSqlCmd.Parameters.AddWithValue("@Name", Definition.Name);
                oSqlCmd.Parameters.AddWithValue("@GroupID", Definition.GroupID);
                oSqlCmd.Parameters.AddWithValue("@GlassObject", Definition.GlassObject);
                // The direction is set after AddWithValue, so the current ID is still sent in and
                // the procedure's value is read back through the same parameter.
                oSqlCmd.Parameters["@ID"].Direction = ParameterDirection.InputOutput;
                oSqlCmd.ExecuteNonQuery();
                // If the procedure leaves @ID null, its string form is empty and int.Parse throws,
                // so the procedure is expected to always set it.
                Definition.ID = int.Parse(oSqlCmd.Parameters["@ID"].Value.ToString());
            }
        }

        /// <summary>
        /// Removes every answer link of one definition so that the caller can insert the current
        /// set.
        /// </summary>
        private void DeleteEntryDoorGlassDefintionToAnswers(SqlConnection oConn, EntryDoorGlassDefinitionData Definition)
        {
            SqlCommand oSqlCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();
                oSqlCmd = new SqlCommand("DeleteEntryDoorGlassDefinitionToAnswer", oConn);
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@GlassDefinitionID", Definition.ID);
                oSqlCmd.ExecuteNonQuery();
            }
            finally
            {
                this.DisposeCommand(oSqlCmd);
            }
        }

        /// <summary>
        /// Inserts one question and answer link for a definition; the caller has already deleted
        /// the previous links.
        /// </summary>
        private void SaveEntryDoorGlassDefinitionToAnswer(SqlConnection oConn, int DefinitionID, GenericQuestionToAnswer QA)
        {
            SqlCommand oSqlCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();
                oSqlCmd = new SqlCommand("AddEntryDoorGlassDefinitionToAnswer", oConn);
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@GlassDefinitionID", DefinitionID);
                oSqlCmd.Parameters.AddWithValue("@QuestionID", QA.QuestionID);
                oSqlCmd.Parameters.AddWithValue("@AnswerID", QA.AnswerID);
                oSqlCmd.ExecuteNonQuery();
            }
            finally
            {
                this.DisposeCommand(oSqlCmd);
            }
        }

        /// <summary>
        /// Removes every image row of one definition before the caller inserts the images it keeps.
        /// </summary>
        private void DeleteEntryDoorGlassDefinitionToImages(SqlConnection oConn, EntryDoorGlassDefinitionData Definition)
        {
            SqlCommand oSqlCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();
                oSqlCmd = new SqlCommand("DeleteEntryDoorGlassDefinitionToImage", oConn);
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@GlassDefinitionID", Definition.ID);
                oSqlCmd.ExecuteNonQuery();
            }
            finally
            {
                this.DisposeCommand(oSqlCmd);
            }
        }

        /// <summary>
        /// Writes one image row through a stored procedure, passing Width and Height as floats and
        /// ImageIndex as an int.
        /// </summary>
        private void SaveEntryDoorGlassDefinitionToImage(SqlConnection oConn, int DefinitionID, EntryDoorGlassDefinitionImage oImage)
        {
            SqlCommand oSqlCmd = null;
            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();
                oSqlCmd = new SqlCommand("AddEditEntryDoorGlassDefinitionToImage", oConn);
                oSqlCmd.CommandType = CommandType.StoredProcedure;
                oSqlCmd.Parameters.AddWithValue("@GlassDefinitionID", DefinitionID);
                oSqlCmd.Parameters.AddWithValue("@ImageIndex", oImage.Index);
                oSqlCmd.Parameters.AddWithValue("@Width", oImage.Width);
                oSqlCmd.Parameters.AddWithValue("@Height", oImage.Height);
                oSqlCmd.Parameters.AddWithValue("@ImageFileName", oImage.ImageFileName);
                oSqlCmd.ExecuteNonQuery();
            }
            finally
            {
                this.DisposeCommand(oSqlCmd);
            }
        }

        /// <summary>
        /// Loads the slab definitions of a group with one joined query and folds the rows into one
        /// item per definition, each holding its glass and question answer pairs.
        /// </summary>
        public EntryDoorSlabDefinitionDataList GetEntryDoorSlabDefinitions(int groupID) 
        {
            EntryDoorSlabDefinitionDataList data = new EntryDoorSlabDefinitionDataList();

            if (!ValidPPConnectionString())
                return data;

            using (SqlConnection connection = new SqlConnection(m_sPPlusConnectionString))
            {
                connection.Open();
                using (SqlCommand main = connection.CreateCommand())
                {

                    // GroupID is passed as a typed Int32 parameter rather than formatted into the
                    // SQL text.
                    main.Parameters.Add(new SqlParameter { ParameterName = "@GroupID", Value = groupID, DbType = DbType.Int32 });
                    // The two link tables are left joined side by side, so their rows multiply. A
                    // definition with 2 glass links and 3 answer links yields 6 rows, each glass
                    // pair appearing 3 times and each answer pair twice. A definition with no
                    // links still yields one row with nulls in both link column sets. ORDER BY ID
                    // keeps every row of a definition consecutive, which the loop below depends
                    // on.
                    main.CommandText = @"
                        Select EntryDoorSlabDefinitions.ID as EDSD_ID
                          , EntryDoorSlabDefinitions.Name as EDSD_Name
                          , EntryDoorSlabDefinitions.CallWidth as EDSD_CallWidth
                          , EntryDoorSlabDefinitions.CallHeight as EDSD_CallHeight
                          , EntryDoorSlabDefinitions.ImageFileName as EDSD_ImageFileName
                          , EntryDoorSlabDefinitions.GroupID as EDSD_GroupID
                          , WDA_CW.AnswerID as WDA_CW_AnswerID
                          , WDA_CW.DisplayName as WDA_CW_DisplayName
                          , WDA_CW.FloatValue as WDA_CW_FloatValue
                          , WDA_CW.Visible as WDA_CW_Visible
                          , WDA_CW.BackendName as WDA_CW_BackendName
                          , WDA_CW.HelpImage as WDA_CW_HelpImage
                          , WDA_CW.HelpDescription as WDA_CW_HelpDescription
                          , WDA_CH.AnswerID as WDA_CH_AnswerID
                          , WDA_CH.DisplayName as WDA_CH_DisplayName
                          , WDA_CH.FloatValue as WDA_CH_FloatValue
                          , WDA_CH.Visible as WDA_CH_Visible
                          , WDA_CH.BackendName as WDA_CH_BackendName
                          , WDA_CH.HelpImage as WDA_CH_HelpImage
                          , WDA_CH.HelpDescription as WDA_CH_HelpDescription
                          , EntryDoorSlabDefinitionToGlass.SlabDefinitionID as EDSDTG_SlabDefinitionID
                          , EntryDoorSlabDefinitionToGlass.GlassQuestionID as EDSDTG_GlassQuestionID
                          , EntryDoorSlabDefinitionToGlass.GlassAnswerID as EDSDTG_GlassAnswerID
                          , EntryDoorSlabDefinitionToAnswer.SlabDefinitionID as EDSDTA_SlabDefinitionID
                          , EntryDoorSlabDefinitionToAnswer.QuestionID as EDSDTA_QuestionID
                          , EntryDoorSlabDefinitionToAnswer.AnswerID as EDSDTA_AnswerID
                        From EntryDoorSlabDefinitions
                          left join WindowDimensionAnswers as WDA_CH on  EntryDoorSlabDefinitions.CallHeight = WDA_CH.AnswerID
                          left join WindowDimensionAnswers as WDA_CW on EntryDoorSlabDefinitions.CallWidth = WDA_CW.AnswerID
                          left join EntryDoorSlabDefinitionToGlass on EntryDoorSlabDefinitions.ID = EntryDoorSlabDefinitionToGlass.SlabDefinitionID
                          left join EntryDoorSlabDefinitionToAnswer on EntryDoorSlabDefinitions.ID = EntryDoorSlabDefinitionToAnswer.SlabDefinitionID
                        WHERE EntryDoorSlabDefinitions.GroupID = @GroupID
                        ORDER BY EntryDoorSlabDefinitions.ID";

                    using (SqlDataReader reader = main.ExecuteReader())
                    {
                        int? previousID= null;
                        EntryDoorSlabDefinitionData currentItem = null;
                        GenericQuestionToAnswer definition = null;

                        // Column ordinals are looked up once before the loop, so the typed getters
                        // do not resolve names on every row.
                        int ofs = reader.GetOrdinal("EDSDTG_SlabDefinitionID");
                        int ofsA = reader.GetOrdinal("EDSDTA_SlabDefinitionID");
                        int ofsQ = reader.GetOrdinal("EDSDTA_QuestionID");
                        int ofsAns = reader.GetOrdinal("EDSDTA_AnswerID");
                        int ofsGQ = reader.GetOrdinal("EDSDTG_GlassQuestionID");
                        int ofsGA = reader.GetOrdinal("EDSDTG_GlassAnswerID");

                        while(reader.Read())
                        {
                            // A new item starts when the row's ID differs from the previous row's,
                            // and on the first row, where previousID has no value yet. This is
                            // correct only because the query sorts by ID.
                            if (!(previousID.HasValue && previousID == (int)reader["EDSD_ID"])) 
                            {
                                currentItem = CreateEDSDDataItem(reader);
                                data.Add(currentItem);
                            }

                            // A non-null link column means this row carries a glass link. The
                            // Contains check is there to skip a pair that was already added from
                            // an earlier row of the cross product.
                            if (!reader.IsDBNull(ofs) && currentItem.ID == reader.GetInt32(ofs))
                            {
                                definition = new GenericQuestionToAnswer(reader.GetGuid(ofsGQ), reader.GetGuid(ofsGA));
                                if (!currentItem.GlassQuestionsAnswers.Contains(definition))
                                    currentItem.GlassQuestionsAnswers.Add(definition);
                            }
                            // This works the same way as the glass link check above, but for the
                            // question answer link columns.
                            if (!reader.IsDBNull(ofsA) && currentItem.ID == reader.GetInt32(ofsA))
                            {
                                definition = new GenericQuestionToAnswer(reader.GetGuid(ofsQ), reader.GetGuid(ofsAns));
                                if (!currentItem.QuestionsAnswers.Contains(definition))
                                    currentItem.QuestionsAnswers.Add(definition);
                            }


                            // Stores the ID of the item just handled, so the next row can tell
                            // whether it belongs to the same definition.
                            previousID = currentItem.ID;
                        }
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Builds a slab definition from the base columns of the current row. The width and height
        /// answers are filled only when their join found a match.
        /// </summary>
        private EntryDoorSlabDefinitionData CreateEDSDDataItem(SqlDataReader reader) 
        {
            EntryDoorSlabDefinitionData item = new EntryDoorSlabDefinitionData();
            item.ID = (int)reader["EDSD_ID"];
            item.Name = reader["EDSD_Name"].ToString();
            item.ImageFileName = reader["EDSD_ImageFileName"].ToString();
            item.GroupID = (int)reader["EDSD_GroupID"];

            // Both start as empty records. When the join found no answer, the item gets a
            // RecordIdAndName with default members rather than null.
            RecordIdAndName width = new RecordIdAndName();
            RecordIdAndName height = new RecordIdAndName();

            object widthID = reader["WDA_CW_AnswerID"];
            if (widthID != DBNull.Value)
            {
                width.ID = new Guid(widthID.ToString());
                width.DisplayName = reader["WDA_CW_DisplayName"].ToString();
                width.BackendName = reader["WDA_CW_BackendName"].ToString();
            }
            object heightID = reader["WDA_CH_AnswerID"];
            if (heightID != DBNull.Value)
            {
                height.ID = new Guid(heightID.ToString());
                height.DisplayName = reader["WDA_CH_DisplayName"].ToString();
                height.BackendName = reader["WDA_CH_BackendName"].ToString();
            }
            item.CallHeight = height;
            item.CallWidth = width;

            return item;
        }

        /// <summary>
        /// Looks up one dimension answer by ID. If several rows match, the last one read wins. If
        /// none match, the record stays empty.
        /// </summary>
        private RecordIdAndName GetCallSizeAnswer(SqlConnection connection, Guid answerID)
        {
            RecordIdAndName data = new RecordIdAndName();
            if (connection.State == ConnectionState.Closed)
                connection.Open();

            StringBuilder query = new StringBuilder();
            query.AppendLine("SELECT AnswerID, DisplayName, BackendName FROM WindowDimensionAnswers");
            // The Guid's default ToString format contains only hex digits and hyphens, and it is
            // written inside single quotes as a string literal.
            query.AppendFormat("WHERE [AnswerID] = '{0}'", answerID.ToString());

            using (SqlCommand oSqlCmd = connection.CreateCommand())
            {
                oSqlCmd.CommandText = query.ToString();
                using (SqlDataReader oDataReader = oSqlCmd.ExecuteReader())
                {
                    while (oDataReader.Read())
                    {
                        data.ID = new Guid(oDataReader["AnswerID"].ToString());
                        data.DisplayName = oDataReader["DisplayName"].ToString();
                        data.BackendName = oDataReader["BackendName"].ToString();
                    }
                }
            }

            return data;
        }


        /// <summary>
        /// Reads the glass question and answer pairs of one slab definition on the caller's
        /// connection, closing only its own reader in the finally block.
        /// </summary>
        private GenericQuestionToAnswerList GetEntryDoorSlabDefinitionToGlassAnswers(SqlConnection oConn, int DefinitionID)
        {
            GenericQuestionToAnswerList list = new GenericQuestionToAnswerList();
            GenericQuestionToAnswer item;
            SqlDataReader oDataReader = null;
            StringBuilder sSQL = new StringBuilder();

            try
            {
                if (oConn.State == ConnectionState.Closed)
                    oConn.Open();

                sSQL.AppendLine("SELECT *");
                sSQL.AppendLine("FROM EntryDoorSlabDefinitionToGlass");
                sSQL.Append("WHERE SlabDefinitionID = " + DefinitionID.ToString());
                oDataReader = new SqlCommand(sSQL.ToString(), oConn).ExecuteReader();

                while (oDataReader.Read())
                {
                    item = new GenericQuestionToAnswer();
                    item.QuestionID = new Guid(oDataReader["GlassQuestionID"].ToString());
                    item.AnswerID = new Guid(oDataReader["GlassAnswerID"].ToString());
                    list.Add(item);
                }
            }
            finally
            {
                this.DisposeReader(oDataReader);
            }
            return list;
        }
    }
}
