/*
 * Lists questions, dimensions and question groups from the PPlus database for the rule builder,
 * and loads full groups and question records for a QuestionLevel. The plain lists share
 * ReadQuestions. It adds the optional multiple-choice filter and ORDER BY BackendName to the
 * caller's SELECT and pairs each question with a group ID; GroupQuestions or ReadQuestionList then
 * shape those pairs. The level loaders build SQL from the QuestionLevel's table and column names,
 * read whole rows with SELECT *, and fetch optional columns through Column, so a table may lack
 * some of them. LoadAllQuestionGroups loads the questions first and then places each one in the
 * group whose ID matches. Every public method opens its own connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The questions, dimensions and question groups the rule builder lists, over the tables and
    /// columns of the pieces' name lists (GetWindowQuestionNames, GetWindowDimensionNames...).
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        // The pieces' multiple-choice filter: question types 0 and 3.
        private const string MultiChoiceOnlyFilter = " WHERE (QuestionType = 0 OR QuestionType = 3)";

        public List<QuestionGroup> GetWindowQuestionGroups()
        {
            // The table passed in must have GroupID, GroupName, GroupOrder and BackendName
            // columns, because ReadQuestionGroups builds one query for both tables.
            return ReadQuestionGroups("QuestionGroups");
        }

        public List<QuestionGroup> GetWrappingQuestionGroups()
        {
            return ReadQuestionGroups("WrappingQuestionGroups");
        }

        public string GetQuestionGroupNameForWindowQuestion(Guid questionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT QuestionGroups.GroupName FROM Questions INNER JOIN QuestionGroups ON QuestionGroups.GroupID = Questions.GroupID WHERE Questions.QuestionID = @QuestionID", conn))
                {
                    cmd.Parameters.AddWithValue("@QuestionID", questionID);
                    // ExecuteScalar gives null when no row joins, and "as string" turns a NULL
                    // GroupName into null. Either way the caller gets null rather than an
                    // exception.
                    return cmd.ExecuteScalar() as string;
                }
            }
        }

        public Dictionary<Guid, List<Question>> GetWindowQuestionsByGroupId(bool multiChoiceOnly)
        {
            // This query names GroupID, so ReadQuestions reads each question's group. Questions
            // whose GroupID is NULL are collected under Guid.Empty.
            return GroupQuestions(ReadQuestions("SELECT QuestionID, GroupID, BackendName, DisplayName, QuestionType FROM Questions", multiChoiceOnly));
        }

        public Dictionary<Guid, List<Question>> GetWrappingQuestionsByGroupId(bool multiChoiceOnly)
        {
            return GroupQuestions(ReadQuestions("SELECT QuestionID, GroupID, BackendName, DisplayName, QuestionType FROM WrappingQuestions", multiChoiceOnly));
        }

        public List<Question> GetGrilleAppQuestions(bool multiChoiceOnly)
        {
            // These queries carry no GroupID, so every pair gets Guid.Empty as its key.
            // ReadQuestionList drops the keys anyway.
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM GrilleAppQuestion", multiChoiceOnly);
        }

        public List<Question> GetGrillePatternQuestions(bool multiChoiceOnly)
        {
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM GrillePatternQuestion", multiChoiceOnly);
        }

        public List<Question> GetLayoutQuestions(bool multiChoiceOnly)
        {
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM LayoutQuestions", multiChoiceOnly);
        }

        public List<Question> GetExtensibleMullQuestions()
        {
            // Passing false means the multiple-choice filter is never applied to mull questions or
            // to the dimension lists below.
            return ReadQuestionList("SELECT QuestionID, BackendName, DisplayName, QuestionType FROM MullQuestions", false);
        }

        public List<Question> GetWindowDimensions()
        {
            // DimensionID is aliased to QuestionID because ReadQuestions reads the ID under that
            // name only.
            return ReadQuestionList("SELECT DimensionID AS QuestionID, BackendName, DisplayName, QuestionType FROM WindowDimensions", false);
        }

        public List<Question> GetWindowsetDimensions()
        {
            // Window set dimensions are the Dimensions table, as in GetWindowSetDimensionNames.
            return ReadQuestionList("SELECT DimensionID AS QuestionID, BackendName, DisplayName, QuestionType FROM Dimensions", false);
        }

        public List<Question> GetWindowgroupDimensions()
        {
            return ReadQuestionList("SELECT DimensionID AS QuestionID, BackendName, DisplayName, QuestionType FROM WindowGroupDimensions", false);
        }

        /// <summary>
        /// The level's question groups (or, for a level without a group table, one group named
        /// after the level, as LoadBareboneQuestions builds it), each with its questions.
        /// </summary>
        public FullQuestionGroupList LoadAllQuestionGroups(QuestionLevel Level, bool LoadAssignments)
        {
            var groups = new FullQuestionGroupList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // A level without a question table gives an empty list instead of a query. The
                // questions are read before the group query, on the same connection, after their
                // readers have been disposed.
                FullQuestionList questions = Level.TableQuestion == null ? new FullQuestionList() : LoadAllQuestions(Level, conn, LoadAssignments);
                // For a level without a group table, one built group holds every question, named
                // after the level and marked as existing. Returning here skips the matching loop
                // below.
                if (Level.TableGroup == null)
                {
                    var group = new FullQuestionGroup { GroupName = Level.DisplayName, BackendName = Level.DisplayName, QuestionLevel = Level, Questions = questions };
                    group.RecordExists = true;
                    groups.Add(group);
                    return groups;
                }
                // SELECT * returns whatever columns the level's group table has. The optional ones
                // are then picked by name through Column.
                using (SqlCommand cmd = new SqlCommand("SELECT * FROM " + Level.TableGroup + " ORDER BY " + Level.TableGroupOrderEntity, conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var group = new FullQuestionGroup { QuestionLevel = Level, Questions = new FullQuestionList() };
                        // Int-keyed groups keep their int ID and also get a Guid made by
                        // IntIDToGuid for this level. That way every group has a Guid GroupID for
                        // the FindByID lookup below.
                        if (Level.TableGroupIDEntityType == SqlDbType.Int)
                        {
                            group.IntGroupID = Convert.ToInt32(reader[Level.TableGroupIDEntity]);
                            group.GroupID = IntIDToGuid(group.IntGroupID, Level);
                        }
                        else
                        {
                            group.GroupID = (Guid)reader[Level.TableGroupIDEntity];
                        }
                        group.GroupName = Column(reader, Level.TableGroupNameEntity) as string;
                        group.BackendName = Column(reader, "BackendName") as string;
                        // A missing or NULL order column falls through ?? to 0.
                        group.GroupOrder = Convert.ToInt32(Column(reader, Level.TableGroupOrderEntity) ?? 0);
                        object state = Column(reader, "DefaultExpandedState");
                        // The state may be stored as a bit or as a number. true maps to Expanded,
                        // false to Collapsed, and a number such as 1 is cast straight to
                        // ExpandedState. A missing or NULL value leaves the group's default.
                        if (state != null)
                            group.DefaultExpandedState = state is bool ? ((bool)state ? ExpandedState.Expanded : ExpandedState.Collapsed) : (ExpandedState)Convert.ToInt32(state);
                        if (Level.UsesInfoLinks)
                        {
                            group.InfoLinkURL = Column(reader, "InfoLinkURL") as string;
                            group.InfoLinkIconURL = Column(reader, "InfoLinkIconURL") as string;
                            group.InfoLinkToolTipMessage = Column(reader, "InfoLinkToolTipMessage") as string;
                        }
                        group.RecordExists = true;
                        groups.Add(group);
                    }
                }
                // A question whose GroupID equals a loaded group's GroupID is added to that
                // group's Questions. A question whose group is not found is left out of every
                // group.
                foreach (FullQuestion question in questions)
                {
                    FullQuestionGroup group = groups.FindByID(question.GroupID);
                    if (group != null)
                        group.Questions.Add(question);
                }
            }
            return groups;
        }

        public FullQuestionList LoadAllQuestions(QuestionLevel Level, bool LoadAssignments)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // This overload opens a connection for one level. The private overload lets
                // LoadAllQuestionGroups reuse the connection it already has open.
                return LoadAllQuestions(Level, conn, LoadAssignments);
            }
        }

        /// <summary>
        /// The level's question records, in question order, with the columns SaveQuestionRecord
        /// writes for the level; with LoadAssignments, each question's answers (through their
        /// question-to-answer rows) and entity assignments as well.
        /// </summary>
        private FullQuestionList LoadAllQuestions(QuestionLevel Level, SqlConnection conn, bool LoadAssignments)
        {
            var questions = new FullQuestionList();
            // The reader is disposed at the end of this using, before the answer and assignment
            // queries run on the same connection. A connection holds only one open reader unless
            // multiple active result sets are enabled.
            using (SqlCommand cmd = new SqlCommand("SELECT * FROM " + Level.TableQuestion + " ORDER BY " + Level.QuestionOrderColumnName, conn))
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    questions.Add(ReadFullQuestion(Level, reader));
                }
            }
            if (LoadAssignments)
            {
                // Answers and assignments are loaded once for the whole level and split per
                // question in memory, instead of one query per question.
                FullAnswerList answers = LoadAllQuestionAnswers(Level, conn, true);
                QuestionAssignmentList assignments = LoadAllQuestionAssignments(Level, conn);
                foreach (FullQuestion question in questions)
                {
                    // Int-keyed levels match answers and assignments by QuestionIntID, all others
                    // by the Guid QuestionID.
                    question.Answers = Level.IsQuestionIDInt ? answers.SubsetByQuestion(question.QuestionIntID) : answers.SubsetByQuestion(question.QuestionID);
                    question.Assignments = Level.IsQuestionIDInt ? assignments.SubsetByQuestion(question.QuestionIntID) : assignments.SubsetByQuestion(question.QuestionID);
                }
            }
            return questions;
        }

        private static FullQuestion ReadFullQuestion(QuestionLevel Level, SqlDataReader reader)
        {
            var question = new FullQuestion { Level = Level };
            // An int-keyed question also gets a Guid made from its int ID by the level, so every
            // question carries a Guid QuestionID.
            if (Level.IsQuestionIDInt)
            {
                question.QuestionIntID = Convert.ToInt32(reader[Level.QuestionIDColumnName]);
                question.QuestionID = IntIDToGuid(question.QuestionIntID, Level);
            }
            else
            {
                question.QuestionID = (Guid)reader[Level.QuestionIDColumnName];
            }
            question.DisplayName = Column(reader, "DisplayName") as string;
            question.BackendName = Column(reader, "BackendName") as string;
            question.QuestionOrder = Convert.ToInt32(Column(reader, Level.QuestionOrderColumnName) ?? 0);
            object o;
            // Each optional field is read only when the level declares that column and the value
            // is not NULL; otherwise the FullQuestion keeps its default. Because &&
            // short-circuits, Column is not even called when the flag is false.
            if (Level.HasQuestionType && (o = Column(reader, "QuestionType")) != null)
                question.QuestionType = (QuestionTypes)Convert.ToInt32(o);
            if (Level.HasQuestionGroups && (o = Column(reader, "GroupID")) != null)
                question.GroupID = (Guid)o;
            if (Level.HasVisible && (o = Column(reader, "Visible")) != null)
                question.Visible = Convert.ToBoolean(o);
            if (Level.HasConvertUOMOnDisplay && (o = Column(reader, Level.UOMConversionCol)) != null)
                question.UOMConversion = Convert.ToBoolean(o);
            if (Level.UsesInfoLinks)
            {
                question.InfoLinkURL = Column(reader, "InfoLinkURL") as string;
                if (Level.HasInfoLinkIconInfo)
                    question.InfoLinkIconURL = Column(reader, "InfoLinkIconURL") as string;
            }
            if (Level.UsesQuestionMarketingText)
                question.MarketingText = Column(reader, Level.QuestionMarketingTextColumnName) as string;
            if (Level.HasCallQuestionChangeLogic && (o = Column(reader, "CallQuestionChangeLogic")) != null)
                question.CallQuestionChangeLogic = Convert.ToBoolean(o);
            if (Level.HasIncludeInAttr && (o = Column(reader, "IncludeInAttributeDisplay")) != null)
                question.IncludeInAttributeDisplay = Convert.ToBoolean(o);
            if (Level.HasCausesRedraw && (o = Column(reader, "CausesRedraw")) != null)
                question.CausesRedraw = Convert.ToBoolean(o);
            if (Level.HasCommonLogicValue && (o = Column(reader, "CommonLogicValue")) != null)
                question.CommonLogicValue = (CommonLogicValues)Convert.ToInt32(o);
            if (Level.HasDeleteGlass && (o = Column(reader, "DeleteGlass")) != null)
                question.DeleteGlass = Convert.ToBoolean(o);
            if (Level.HasExcludeFromHash && (o = Column(reader, "ExcludeFromHash")) != null)
                question.ExcludeFromHash = Convert.ToBoolean(o);
            if (Level.HasPreserveOnTransform && (o = Column(reader, "PreserveOnTransform")) != null)
                question.PreserveOnTransform = Convert.ToBoolean(o);
            if (Level.HasUnansweredStopType && (o = Column(reader, "UnansweredStopType")) != null)
                question.UnansweredStopType = (TormeVex.StopTypeEnum)Convert.ToInt32(o);
            if (Level.HasRequireAllSelected && (o = Column(reader, "RequireAllUnitsInWindowSetSelected")) != null)
                question.RequireAllUnitsInWindowSetSelected = Convert.ToBoolean(o);
            if (Level.HasShowInDEC && (o = Column(reader, "ShowInDEC")) != null)
                question.ShowInDEC = Convert.ToBoolean(o);
            // DefaultAnswer, like the info-link and marketing strings, is assigned even when NULL,
            // so it becomes null instead of keeping a default.
            if (Level.HasDefaultAnswerInQ)
                question.DefaultAnswer = Column(reader, "DefaultAnswer") as string;
            if (Level.HasLayoutQuestionType && (o = Column(reader, "LayoutQuestionType")) != null)
                question.LayoutQuestionType = (LayoutQuestionTypes)Convert.ToInt32(o);
            if (Level.HasIncludeInGCPrefs)
            {
                if ((o = Column(reader, "IncludeInGC")) != null)
                    question.IncludeInGC = Convert.ToBoolean(o);
                if ((o = Column(reader, "IncludeInPref")) != null)
                    question.IncludeInPref = Convert.ToBoolean(o);
            }
            if (Level.HasAllowDrawingPreview && (o = Column(reader, "AllowDrawingPreview")) != null)
                question.AllowDrawingPreview = Convert.ToBoolean(o);
            // These column names are held with a leading @, in parameter form, so it is trimmed
            // off before the lookup. A name like @X is looked up as X.
            if (Level.HasConsistencyCheck && (o = Column(reader, Level.ConCheckColumnName.TrimStart('@'))) != null)
                question.CheckInconsistency = Convert.ToBoolean(o);
            if (Level.HasConsistencyCheckLock && (o = Column(reader, Level.ConCheckLockedColumnName.TrimStart('@'))) != null)
                question.InconsistencyCheckLocked = Convert.ToBoolean(o);
            question.RecordExists = true;
            return question;
        }

        /// <summary>
        /// A column's value, or null when it is NULL or the table has no such column (the column
        /// names SaveQuestionRecord's stored-procedure parameters imply).
        /// </summary>
        private static object Column(SqlDataReader reader, string name)
        {
            // The match ignores case and the first matching field wins. A NULL value and a missing
            // column both give null, so callers cannot tell them apart.
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (string.Equals(reader.GetName(i), name, StringComparison.OrdinalIgnoreCase))
                    return reader.IsDBNull(i) ? null : reader.GetValue(i);
            }
            return null;
        }

        private List<QuestionGroup> ReadQuestionGroups(string table)
        {
            var groups = new List<QuestionGroup>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Groups come in GroupOrder order, with BackendName breaking ties.
                using (SqlCommand cmd = new SqlCommand("SELECT GroupID, GroupName FROM " + table + " ORDER BY GroupOrder, BackendName", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // The Guid cast requires a uniqueidentifier GroupID in both group tables.
                        // A NULL GroupName becomes an empty string through ToString.
                        groups.Add(new QuestionGroup
                        {
                            GroupID = (Guid)reader["GroupID"],
                            GroupName = reader["GroupName"].ToString()
                        });
                    }
                }
            }
            return groups;
        }

        private List<Question> ReadQuestionList(string query, bool multiChoiceOnly)
        {
            var questions = new List<Question>();
            // The group keys are dropped and ReadQuestions' BackendName order is kept.
            foreach (KeyValuePair<Guid, Question> question in ReadQuestions(query, multiChoiceOnly))
            {
                questions.Add(question.Value);
            }
            return questions;
        }

        /// <summary>
        /// The questions of the query ordered by backend name, each with its group's ID (empty
        /// where the table has no groups).
        /// </summary>
        private List<KeyValuePair<Guid, Question>> ReadQuestions(string query, bool multiChoiceOnly)
        {
            var questions = new List<KeyValuePair<Guid, Question>>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The filter begins with WHERE, so the caller's query must end at its FROM clause
                // with no WHERE of its own. For LayoutQuestions with the filter on, the text ends
                // "FROM LayoutQuestions WHERE (QuestionType = 0 OR QuestionType = 3) ORDER BY
                // BackendName".
                using (SqlCommand cmd = new SqlCommand(query + (multiChoiceOnly ? MultiChoiceOnlyFilter : "") + " ORDER BY BackendName", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Whether to read a group column depends only on the query text mentioning
                    // GroupID. That holds just for the Questions and WrappingQuestions queries;
                    // reading reader["GroupID"] on the others would throw.
                    bool grouped = query.Contains("GroupID");
                    while (reader.Read())
                    {
                        // A NULL DisplayName becomes null and a NULL QuestionType becomes the
                        // enum's default. A NULL BackendName would become an empty string, since
                        // DBNull.ToString returns one.
                        var question = new Question
                        {
                            // The mull questions' IDs are ints (QuestionLevel.ExtensibleMullQuestions), which the rule builder reads as QuestionIDInt.
                            QuestionID = reader["QuestionID"] is Guid id ? id : Guid.Empty,
                            QuestionIDInt = reader["QuestionID"] is int intID ? intID : 0,
                            BackendName = reader["BackendName"].ToString(),
                            DisplayName = reader["DisplayName"] == DBNull.Value ? null : reader["DisplayName"].ToString(),
                            QuestionType = reader["QuestionType"] == DBNull.Value ? default(QuestionTypes) : (QuestionTypes)Convert.ToInt32(reader["QuestionType"])
                        };
                        // A NULL group column, or a query without groups, gives Guid.Empty as the
                        // key.
                        Guid groupID = grouped && reader["GroupID"] != DBNull.Value ? (Guid)reader["GroupID"] : Guid.Empty;
                        questions.Add(new KeyValuePair<Guid, Question>(groupID, question));
                    }
                }
            }
            return questions;
        }

        private static Dictionary<Guid, List<Question>> GroupQuestions(List<KeyValuePair<Guid, Question>> questions)
        {
            // The first question of each group creates that group's list, and every list keeps the
            // input's BackendName order. For example, the pairs (G1,A), (G2,B), (G1,C) become G1:
            // [A, C] and G2: [B].
            var byGroup = new Dictionary<Guid, List<Question>>();
            foreach (KeyValuePair<Guid, Question> question in questions)
            {
                List<Question> group;
                if (!byGroup.TryGetValue(question.Key, out group))
                {
                    group = new List<Question>();
                    byGroup.Add(question.Key, group);
                }
                group.Add(question.Value);
            }
            return byGroup;
        }
    }
}
