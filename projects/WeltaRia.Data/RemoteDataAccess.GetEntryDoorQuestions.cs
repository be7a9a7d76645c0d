using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
namespace WeltaRia.Data
{
    /// <summary>
    /// Implementation of IAppDataAccess using SQL database
    /// </summary>
    public partial class RemoteDataAccess
    {
        #region EntryDoor Support

        #region EntryDoorQuestions

        /// <summary>
        /// Returns all active EntryDoorQuestions for the specified level
        /// </summary>
        /// <param name="level">The Quote/Order/Unit level to get the questions for.</param>
        /// <returns>List of active questions for the specified level.</returns>
        [Obsolete("No longer supported without a Window object parameter.", true)]
        public QuestionList GetEntryDoorQuestions(EntryDoorQuestionCategories level)
        {
            // These overloads are marked obsolete as errors, so any call to them fails to compile.
            // The body is kept only to satisfy the signature.
            return GetEntryDoorQuestions(null, level);
        }

        /// <summary>
        /// Returns all active EntryDoorQuestions for the specified level
        /// </summary>
        /// <param name="level">The Quote/Order/Unit level to get the questions for.</param>
        /// <param name="loadAnswers">Not used; kept for compatibility.</param>
        /// <returns>List of active questions for the specified level.</returns>
        [Obsolete("No longer supported without a Window object parameter.", true)]
        public QuestionList GetEntryDoorQuestions(EntryDoorQuestionCategories level, bool loadAnswers)
        {
            return GetEntryDoorQuestions(null, level, loadAnswers);
        }

        /// <summary>
        /// Returns all active EntryDoorQuestions for the specified level
        /// </summary>
        /// <param name="window">The window/unit to load the questions for.</param>
        /// <param name="level">Identifies the level the questions are for.</param>
        /// <returns>List of questions.</returns>
        public QuestionList GetEntryDoorQuestions(object window, EntryDoorQuestionCategories level)
        {
            return GetEntryDoorQuestions(window, level, false);
        }

        /// <summary>
        /// Returns all active EntryDoorQuestions for the specified level
        /// </summary>
        /// <param name="window">The window/unit to load the questions for.</param>
        /// <param name="level">Identifies the level the questions are for.</param>
        /// <param name="loadAnswers">Not used; kept for compatibility.</param>
        /// <returns>List of active questions for the specified level.</returns>
        public QuestionList GetEntryDoorQuestions(object window, EntryDoorQuestionCategories level, bool loadAnswers)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                // The window must be an AWindow or null. Any other type throws
                // InvalidCastException at this cast.
                return DataAccessStatic.GetEntryDoorQuestions(connection, null, m_eCurrentSchemaVersion, (AWindow)window, level, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Returns the question to select the glass for an entry door
        /// </summary>
        /// <returns></returns>
        [Obsolete("No longer supported without a Window object parameter.", true)]
        public Question GetEntryDoorMainGlassQuestion()
        {
            return GetEntryDoorMainGlassQuestion(null);
        }

        /// <summary>
        /// Returns the question to select the glass for an entry door door
        /// </summary>
        /// <param name="loadAnswers">Not used; kept for compatibility.</param>
        /// <returns></returns>
        [Obsolete("No longer supported without a Window object parameter.", true)]
        public Question GetEntryDoorMainGlassQuestion(bool loadAnswers)
        {
            return GetEntryDoorMainGlassQuestion(null, loadAnswers);
        }

        /// <summary>
        /// Returns the question to select the glass for an entry door
        /// </summary>
        /// <param name="window">The window/unit to load the questions for.</param>
        /// <returns>The entry door glass main question if found, <b>null</b> otherwise.</returns>
        public Question GetEntryDoorMainGlassQuestion(object window)
        {
            return GetEntryDoorMainGlassQuestion(window, false);
        }

        /// <summary>
        /// Returns the question to select the glass for an entry door
        /// </summary>
        /// <param name="window">The window/unit to load the questions for.</param>
        /// <param name="loadAnswers">Not used; kept for compatibility.</param>
        /// <returns>The entry door glass main question if found, <b>null</b> otherwise.</returns>
        public Question GetEntryDoorMainGlassQuestion(object window, bool loadAnswers)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorMainGlassQuestion(connection, null, m_eCurrentSchemaVersion, (AWindow)window, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Loads the question assignments for a door entry group
        /// </summary>
        /// <param name="groupId">The door entry group id</param>
        /// <returns>The entry door questions for the group.</returns>
        public List<EntryDoorQuestion> GetEntryDoorQuestionAssignments(int groupId)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorQuestionAssignments(connection, null, m_eCurrentSchemaVersion, groupId, m_oCache, m_oCacheSettings);
            }
        }

        #endregion EntryDoorQuestions

        #region EntryDoorGlassDefinitions

        /// <summary>
        /// Returns the EntryDoorGlassDefinition for this window.
        /// </summary>
        /// <param name="Window"></param>
        /// <returns></returns>
        public EntryDoorGlassDefinition GetEntryDoorGlassDefinition(object Window)
        {
            // A null window, or a schema without entry doors, returns null before any query runs.
            if (Window == null || m_eCurrentSchemaVersion < DBSchemaVersions.JBI13_0_EntryDoors) return null;

            AWindow _myWindow = (AWindow)Window;
            List<Guid> ids = new List<Guid>();
            List<Question> questions = new List<Question>();
            string key = "";

            foreach (Question question in GetEntryDoorQuestions(Window, EntryDoorQuestionCategories.MainGlass))
            {
                ids.Add(question.QuestionID);
            }

            foreach (QuestionGroup group in _myWindow.QuestionGroups)
            {
                foreach (Question question in group.Questions)
                {
                    // Hidden questions are left out, so they cause the count check below to fail.
                    if (ids.Contains(question.QuestionID) && question.Visible)
                    {
                        questions.Add(question);
                    }
                }
            }

            // Unless every main-glass question for this window is present and visible on the unit,
            // no definition is looked up and nothing is cached. A hidden or missing question means
            // the selection is incomplete.
            if (ids.Count != questions.Count) return null;

            foreach (Question question in questions)
            {
                // The cache key joins, in question order, each answer ID (or the free-text value
                // when there is no answer) and then the entry door group ID. With answers A and B
                // in group 4, the key is "AB4". Keys are joined with no separator, so the order of
                // questions and answers matters.
                key += question.CurrentAnswer != null ? question.CurrentAnswer.ID.ToString() : question.CurrentStringValue;
            }

            key += _myWindow.EntryDoorGroupID.ToString();

            // A null result is cached too, since the Add below runs whether or not a row was
            // found. A selection with no definition is therefore not queried again for the life of
            // this object.
            if (!m_dicEntryDoorGlassDefinitions.ContainsKey(key))
            {
                EntryDoorGlassDefinition definition = null;

                // build the sql statement
                System.Text.StringBuilder _sb = new System.Text.StringBuilder();

                bool firstquestion = true;

                _sb.AppendLine("SELECT TOP 1 *");
                _sb.AppendLine("FROM EntryDoorGlassDefinitions WITH (NOLOCK)");
                _sb.AppendLine("WHERE [ID] IN");
                _sb.AppendLine("(");
                _sb.AppendLine("SELECT [GlassDefinitionID]");
                _sb.AppendLine("FROM EntryDoorGlassDefinitionToAnswer WITH (NOLOCK)");

                if (questions.Count > 0)
                {
                    _sb.AppendLine("WHERE (");
                    foreach (Question question in questions)
                    {
                        string _statement = firstquestion ? string.Empty : "OR ";
                        _statement += "([QuestionID] = '" + question.QuestionID.ToString() + "' AND [AnswerID] = '";
                        // An unanswered question is matched against Guid.Empty as its answer ID.
                        _statement += question.CurrentAnswer != null ? question.CurrentAnswer.ID.ToString() : Guid.Empty.ToString();
                        _statement += "')";
                        _sb.AppendLine(_statement);
                        firstquestion = false;
                    }
                    _sb.AppendLine(")");

                }
                _sb.AppendLine("GROUP BY [GlassDefinitionID]");
                // A definition qualifies only when it has a matching row for every selected
                // question/answer pair. With 3 visible questions, a definition needs all 3 pairs;
                // one that matches only 2 is excluded.
                _sb.AppendLine("HAVING COUNT(*) = " + questions.Count.ToString());
                _sb.AppendLine(")");

                // The group filter is added only on schemas that have entry door groups. Older
                // schemas match across all definitions.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.JBI28_0_EntryDoorGroups)
                {
                    _sb.AppendLine("AND [GroupID] = " + _myWindow.EntryDoorGroupID.ToString());
                }

                using (System.Data.SqlClient.SqlConnection _cn = GetSQLConnection())
                {
                    using (System.Data.SqlClient.SqlCommand _cmd = new System.Data.SqlClient.SqlCommand(_sb.ToString(), _cn))
                    {
                        using (System.Data.SqlClient.SqlDataReader _reader = _cmd.ExecuteReader())
                        {
                            // Get the definition row
                            while (_reader.Read())
                            {
                                definition = new EntryDoorGlassDefinition();
                                definition.ID = int.Parse(_reader["ID"].ToString());
                                definition.Name = _reader["Name"].ToString();
                                // On older schemas GlassObject is left at its default. On newer
                                // schemas a NULL column reads as false.
                                if (m_eCurrentSchemaVersion >= DBSchemaVersions.JBI25_0_EntryDoorGlassObject)
                                {
                                    if (_reader["GlassObject"] != DBNull.Value)
                                    {
                                        definition.GlassObject = bool.Parse(_reader["GlassObject"].ToString());
                                    }
                                    else
                                    {
                                        definition.GlassObject = false;
                                    }
                                }
                                // Only the first row is used, in line with TOP 1.
                                break;
                            }
                        }
                    }
                }

                // Child data is loaded only after the reader and connection above have been
                // disposed. Each loader opens its own connection.
                if (definition != null)
                {
                    LoadEntryDoorGlassDefinitionQuestionsAnswers(definition);
                    LoadEntryDoorGlassDefinitionImages(definition);
                }

                m_dicEntryDoorGlassDefinitions.Add(key, definition);
            }

            return m_dicEntryDoorGlassDefinitions[key];
        }

        /// <summary>
        /// Returns the EntryDoorGlassDefinition for this window.
        /// </summary>
        /// <param name="QuestionID"></param>
        /// <param name="AnswerIDs"></param>
        [Obsolete("This function does not support entry door groups. Switch to using the GetEntryDoorGlassDefinitions overload that takes in the unit's entry door group ID value.", false)]
        public EntryDoorGlassDefinitionList GetEntryDoorGlassDefinitions(Guid QuestionID, List<Guid> AnswerIDs)
        {
            // Group 0 selects the default entry doors.
            return GetEntryDoorGlassDefinitions(QuestionID, AnswerIDs, 0);
        }

        /// <summary>
        /// Returns the EntryDoorGlassDefinition for this set of answers.
        /// </summary>
        /// <param name="QuestionID">The main glass question ID</param>
        /// <param name="AnswerIDs">The selected answers.</param>
        /// <param name="GroupID">The selected entry door group ID: 0 == default entry doors, anything else == entry door groups.</param>
        /// <returns>A filterable EntryDoorGlassDefinitionList for the matching selected options.</returns>
        public EntryDoorGlassDefinitionList GetEntryDoorGlassDefinitions(Guid QuestionID, List<Guid> AnswerIDs, int GroupID)
        {
            // An empty question ID, null answers, or a schema without entry doors returns null,
            // not an empty list.
            if (Guid.Empty.Equals(QuestionID) || AnswerIDs == null || m_eCurrentSchemaVersion < DBSchemaVersions.JBI13_0_EntryDoors)
            {
                return null;
            }

            string key = QuestionID.ToString() + GroupID.ToString();
            // Cache entries are per main-glass question plus group. For example, the question GUID
            // text followed by "0" holds the default entry doors.
            if (!m_dicMainGlassAnswersToEntryDoorGlassDefinitions.ContainsKey(key))
            {
                m_dicMainGlassAnswersToEntryDoorGlassDefinitions.Add(key, new Dictionary<Guid, List<EntryDoorGlassDefinition>>());
            }

            var uncachedAnswerIDs = new HashSet<Guid>();
            var answerIdToGlassDefinitions = m_dicMainGlassAnswersToEntryDoorGlassDefinitions[key];
            var result = new EntryDoorGlassDefinitionList();

            // Collect any glass definitions for each answer ID from memory. If there are any that aren't already there, store the rest in a separate list.
            foreach (var answerID in AnswerIDs)
            {
                if (!answerIdToGlassDefinitions.ContainsKey(answerID))
                {
                    uncachedAnswerIDs.Add(answerID);
                    // An empty list is stored before the query runs. An answer with no definitions
                    // then stays cached as empty and is not queried again. A duplicate answer ID
                    // later in the same call finds this entry and adds nothing twice.
                    answerIdToGlassDefinitions.Add(answerID, new List<EntryDoorGlassDefinition>());
                }
                else
                {
                    foreach (var definition in answerIdToGlassDefinitions[answerID])
                    {
                        result.Add(definition);
                    }
                }
            }

            // Only answers missing from the cache reach the database. If every answer is cached,
            // no connection is opened.
            if (uncachedAnswerIDs.Count > 0)
            {
                Dictionary<Guid, List<EntryDoorGlassDefinition>> uncachedDefinitions;
                try
                {
                    uncachedDefinitions = GetEntryDoorGlassDefinitionsUncached(QuestionID, uncachedAnswerIDs, GroupID);
                }
                catch
                {
                    foreach (var answerID in uncachedAnswerIDs)
                    {
                        answerIdToGlassDefinitions.Remove(answerID);
                    }
                    throw;
                }
                foreach (var kvp in uncachedDefinitions)
                {
                    foreach (var definition in kvp.Value)
                    {
                        // Every key returned here was one of the uncached IDs, because the query
                        // is limited to them. The list created above therefore already exists.
                        answerIdToGlassDefinitions[kvp.Key].Add(definition);
                        result.Add(definition);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Returns one list of definitions per answer ID that has matches. Answers with no matching
        /// rows get no key at all.
        /// </summary>
        private Dictionary<Guid, List<EntryDoorGlassDefinition>> GetEntryDoorGlassDefinitionsUncached(Guid QuestionID, IEnumerable<Guid> AnswerIDs, int GroupID)
        {
            var answerIdToGlassDefinitions = new Dictionary<Guid, List<EntryDoorGlassDefinition>>();
            var idToGlassDefinition = new Dictionary<int, EntryDoorGlassDefinition>();
            var queryBuilder = new System.Text.StringBuilder();

            // A definition linked to several of the answers comes back once per answer. Rows for
            // the same definition share one object.
            queryBuilder.AppendLine("SELECT GDTA.AnswerID, GD.* ");
            queryBuilder.AppendLine("FROM   EntryDoorGlassDefinitionToAnswer GDTA WITH(NOLOCK)");
            queryBuilder.AppendLine("       INNER JOIN EntryDoorGlassDefinitions GD WITH(NOLOCK) ON GDTA.GlassDefinitionID = GD.ID ");
            queryBuilder.AppendLine("WHERE  GDTA.QuestionID = @QuestionID");
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.JBI28_0_EntryDoorGroups)
            {
                queryBuilder.AppendLine("       AND GD.GroupID = @GroupID");
            }
            queryBuilder.AppendLine("       AND GDTA.AnswerID IN (");

            var first = true;
            foreach (var id in AnswerIDs)
            {
                if (!first)
                {
                    queryBuilder.Append(", ");
                }
                queryBuilder.Append("'").Append(id).Append("'");
                first = false;
            }

            queryBuilder.AppendLine(")");

            using (System.Data.SqlClient.SqlConnection _cn = GetSQLConnection())
            using (System.Data.SqlClient.SqlCommand _cmd = new System.Data.SqlClient.SqlCommand(queryBuilder.ToString(), _cn))
            {
                _cmd.CommandType = System.Data.CommandType.Text;

                _cmd.Parameters.AddWithValue("@QuestionID", QuestionID);
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.JBI28_0_EntryDoorGroups)
                {
                    _cmd.Parameters.AddWithValue("@GroupID", GroupID);
                }

                using (System.Data.SqlClient.SqlDataReader _reader = _cmd.ExecuteReader())
                {
                    while (_reader.Read())
                    {
                        var glassDefinitionId = int.Parse(Convert.ToString(_reader["ID"]));
                        EntryDoorGlassDefinition glassDefinition;
                        if (!idToGlassDefinition.TryGetValue(glassDefinitionId, out glassDefinition))
                        {
                            glassDefinition = new EntryDoorGlassDefinition();
                            glassDefinition.ID = glassDefinitionId;
                            glassDefinition.Name = Convert.ToString(_reader["Name"]);
                            idToGlassDefinition.Add(glassDefinitionId, glassDefinition);
                        }

                        var answerId = new Guid(_reader["AnswerID"].ToString());

                        if (!answerIdToGlassDefinitions.ContainsKey(answerId))
                        {
                            answerIdToGlassDefinitions.Add(answerId, new List<EntryDoorGlassDefinition>());
                        }

                        answerIdToGlassDefinitions[answerId].Add(glassDefinition);
                    }
                }
            }

            LoadEntryDoorGlassDefinitionQuestionsAnswers(answerIdToGlassDefinitions);
            LoadEntryDoorGlassDefinitionImages(answerIdToGlassDefinitions);

            return answerIdToGlassDefinitions;
        }

        /// <summary>
        /// Loads the definition question to answer relationships.
        /// </summary>
        /// <param name="Definition"></param>
        private void LoadEntryDoorGlassDefinitionQuestionsAnswers(EntryDoorGlassDefinition Definition)
        {
            // A null definition, or a schema without entry doors, leaves QuestionsAnswers
            // untouched.
            if (Definition == null || m_eCurrentSchemaVersion < DBSchemaVersions.JBI13_0_EntryDoors)
            {
                return;
            }

            GenericQuestionToAnswer _qa;

            System.Text.StringBuilder _sb = new System.Text.StringBuilder();
            Definition.QuestionsAnswers = new GenericQuestionToAnswerList();

            using (var _cn = GetSQLConnection())
            using (System.Data.SqlClient.SqlCommand _cmd = m_eCurrentSchemaVersion >= DBSchemaVersions.JBI18_6_ObjectSqlWrap ?
                new System.Data.SqlClient.SqlCommand("LoadEntryDoorGlassDefinitionQuestionsAnswers", _cn) :
                new System.Data.SqlClient.SqlCommand(_sb.ToString(), _cn))
            {
                // Newer schemas call the stored procedure with a typed parameter. Older schemas
                // run inline SQL, which is assigned to CommandText here.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.JBI18_6_ObjectSqlWrap)
                {
                    _cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    var parameter = new System.Data.SqlClient.SqlParameter("@GlassDefinitionID", System.Data.SqlDbType.Int);
                    parameter.Value = Definition.ID.ToString();
                    _cmd.Parameters.Add(parameter);
                }
                else
                {
                    _sb.AppendLine("SELECT *");
                    _sb.AppendLine("FROM EntryDoorGlassDefinitionToAnswer WITH (NOLOCK)");
                    _sb.Append("WHERE [GlassDefinitionID] = " + Definition.ID.ToString());
                    _cmd.CommandText = _sb.ToString();
                    _cmd.CommandType = System.Data.CommandType.Text;
                }

                using (System.Data.SqlClient.SqlDataReader _reader = _cmd.ExecuteReader())
                {
                    while (_reader.Read())
                    {
                        _qa = new GenericQuestionToAnswer();
                        _qa.QuestionID = new Guid(Convert.ToString(_reader["QuestionID"]));
                        _qa.AnswerID = new Guid(Convert.ToString(_reader["AnswerID"]));
                        Definition.QuestionsAnswers.Add(_qa);
                    }
                }
            }
        }

        /// <summary>
        /// Loads the definition question to answer relationships.
        /// </summary>
        /// <param name="Definition"></param>
        private void LoadEntryDoorGlassDefinitionQuestionsAnswers(IDictionary<Guid, List<EntryDoorGlassDefinition>> Definition)
        {
            if (Definition == null || m_eCurrentSchemaVersion < DBSchemaVersions.JBI13_0_EntryDoors)
            {
                return;
            }

            var _sb = new System.Text.StringBuilder();
            _sb.AppendLine("SELECT GlassDefinitionID, QuestionID, AnswerID");
            _sb.AppendLine("FROM EntryDoorGlassDefinitionToAnswer WITH (NOLOCK)");
            _sb.Append("WHERE [GlassDefinitionID] IN (");
            var glassDefinitionIdToDefinition = new Dictionary<int, EntryDoorGlassDefinition>();

            // Create a list of all the definitions (all definition ids) AND create a hash for quick lookup during subsequent processing
            foreach (var definitions in Definition.Values)
            {
                foreach (var definition in definitions)
                {
                    if (glassDefinitionIdToDefinition.ContainsKey(definition.ID))
                    {
                        continue;
                    }

                    if (glassDefinitionIdToDefinition.Count > 0)
                    {
                        _sb.Append(", ");
                    }

                    _sb.Append(definition.ID);
                    glassDefinitionIdToDefinition.Add((definition.ID), definition);
                }
            }

            _sb.Append(") ORDER BY GlassDefinitionID");

            // If there are any definitions, then create a set of questions/answers for each
            if (glassDefinitionIdToDefinition.Count > 0)
            {
                using (System.Data.SqlClient.SqlConnection _cn = GetSQLConnection())
                using (System.Data.SqlClient.SqlCommand _cmd = new System.Data.SqlClient.SqlCommand(_sb.ToString(), _cn))
                using (System.Data.SqlClient.SqlDataReader _reader = _cmd.ExecuteReader())
                {
                    EntryDoorGlassDefinition currentFetchedDefinition = null;
                    while (_reader.Read())
                    {
                        // We've moved onto another definition id - time to process the new one
                        var glassDefinitionId = Convert.ToInt32(_reader["GlassDefinitionID"]);
                        // This grouping depends on the ORDER BY GlassDefinitionID above, which
                        // keeps each definition's rows together. Its list is replaced on its first
                        // row and then appended to. A definition with no rows keeps whatever
                        // QuestionsAnswers it had before.
                        if (currentFetchedDefinition == null || currentFetchedDefinition.ID != glassDefinitionId)
                        {
                            currentFetchedDefinition = glassDefinitionIdToDefinition[glassDefinitionId];
                            currentFetchedDefinition.QuestionsAnswers = new GenericQuestionToAnswerList();
                        }

                        currentFetchedDefinition.QuestionsAnswers.Add(new GenericQuestionToAnswer(
                            new Guid(_reader["QuestionID"].ToString()),
                            new Guid(_reader["AnswerID"].ToString())));
                    }
                }
            }
        }

        /// <summary>
        /// Loads the definition images.
        /// </summary>
        /// <param name="Definition">The definition to load the images for.</param>
        private void LoadEntryDoorGlassDefinitionImages(EntryDoorGlassDefinition Definition)
        {
            // A null definition, or a schema without entry doors, leaves Images untouched.
            if (Definition == null || m_eCurrentSchemaVersion < DBSchemaVersions.JBI13_0_EntryDoors)
            {
                return;
            }

            EntryDoorGlassDefinitionImage _image;
            System.Text.StringBuilder _sb = new System.Text.StringBuilder();
            Definition.Images = new EntryDoorGlassDefinitionImageList();

            using (var _cn = GetSQLConnection())
            using (System.Data.SqlClient.SqlCommand _cmd = m_eCurrentSchemaVersion >= DBSchemaVersions.JBI18_6_ObjectSqlWrap ?
                new System.Data.SqlClient.SqlCommand("LoadEntryDoorGlassDefinitionImages", _cn) :
                new System.Data.SqlClient.SqlCommand(_sb.ToString(), _cn))
            {
                // Newer schemas call the stored procedure with a typed parameter. Older schemas
                // run inline SQL, which is assigned to CommandText here.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.JBI18_6_ObjectSqlWrap)
                {
                    _cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    var parameter = new System.Data.SqlClient.SqlParameter("@GlassDefinitionID", System.Data.SqlDbType.Int);
                    parameter.Value = Definition.ID.ToString();
                    _cmd.Parameters.Add(parameter);
                }
                else
                {
                    _sb.AppendLine("SELECT *");
                    _sb.AppendLine("FROM EntryDoorGlassDefinitionToImage WITH (NOLOCK)");
                    _sb.AppendLine("WHERE [GlassDefinitionID] = " + Definition.ID.ToString());
                    _sb.Append("ORDER BY [ImageIndex]");
                    _cmd.CommandText = _sb.ToString();
                    _cmd.CommandType = System.Data.CommandType.Text;
                }

                using (System.Data.SqlClient.SqlDataReader _reader = _cmd.ExecuteReader())
                {
                    while (_reader.Read())
                    {
                        _image = new EntryDoorGlassDefinitionImage();
                        _image.DefinitionID = Convert.ToInt32(Definition.ID);
                        _image.Height = float.Parse(Convert.ToString(_reader["Height"]));
                        _image.ImageFileName = Convert.ToString(_reader["ImageFileName"]);
                        _image.Index = int.Parse(Convert.ToString(_reader["ImageIndex"]));
                        _image.Width = float.Parse(Convert.ToString(_reader["Width"]));
                        Definition.Images.Add(_image);
                    }
                }
            }
        }

        /// <summary>
        /// Loads the definition images.
        /// </summary>
        /// <param name="Definition">The definition to load the images for.</param>
        private void LoadEntryDoorGlassDefinitionImages(IDictionary<Guid, List<EntryDoorGlassDefinition>> Definition)
        {
            if (Definition == null || m_eCurrentSchemaVersion < DBSchemaVersions.JBI13_0_EntryDoors)
            {
                return;
            }

            var _sb = new System.Text.StringBuilder();

            _sb.AppendLine("SELECT GlassDefinitionID, Height, ImageFileName, ImageIndex, Width");
            _sb.AppendLine("FROM EntryDoorGlassDefinitionToImage");
            _sb.AppendLine("WHERE [GlassDefinitionID] IN ( ");
            var glassDefinitionIdToDefinition = new Dictionary<int, EntryDoorGlassDefinition>();

            // Create a list of all the definitions (all definition ids) AND create a hash for quick lookup during subsequent processing
            foreach (var definitions in Definition.Values)
            {
                foreach (var definition in definitions)
                {
                    if (glassDefinitionIdToDefinition.ContainsKey(definition.ID))
                    {
                        continue;
                    }

                    if (glassDefinitionIdToDefinition.Count > 0)
                    {
                        _sb.Append(", ");
                    }

                    _sb.Append(definition.ID);
                    glassDefinitionIdToDefinition.Add(definition.ID, definition);
                }
            }

            _sb.Append(") ");
            _sb.Append("ORDER BY GlassDefinitionID, ImageIndex");

            // If there are any definitions, then create a set of images for each
            if (glassDefinitionIdToDefinition.Count > 0)
            {
                using (System.Data.SqlClient.SqlConnection _cn = GetSQLConnection())
                using (System.Data.SqlClient.SqlCommand _cmd = new System.Data.SqlClient.SqlCommand(_sb.ToString(), _cn))
                using (System.Data.SqlClient.SqlDataReader _reader = _cmd.ExecuteReader())
                {
                    EntryDoorGlassDefinition currentFetchedDefinition = null;
                    while (_reader.Read())
                    {
                        // We've moved onto another definition id - time to process the new one
                        var glassDefinitionId = Convert.ToInt32(_reader["GlassDefinitionID"]);
                        // The rows are ordered by definition and then by ImageIndex. Each
                        // definition's images are therefore contiguous and added in index order. A
                        // definition with no image rows keeps its previous Images value.
                        if (currentFetchedDefinition == null || currentFetchedDefinition.ID != glassDefinitionId)
                        {
                            currentFetchedDefinition = glassDefinitionIdToDefinition[glassDefinitionId];
                            currentFetchedDefinition.Images = new EntryDoorGlassDefinitionImageList();
                        }

                        currentFetchedDefinition.Images.Add(new EntryDoorGlassDefinitionImage(
                            glassDefinitionId,
                            Convert.ToInt32(_reader["ImageIndex"]),
                            Convert.ToSingle(_reader["Height"]),
                            Convert.ToSingle(_reader["Width"]),
                            Convert.ToString(_reader["ImageFileName"])));
                    }
                }
            }
        }

        #endregion EntryDoorGlassDefinitions

        #region EntryDoorSlabDefinitions

        /// <summary>
        /// Returns the EntryDoorSlabDefinition for this window, if there is one available.
        /// </summary>
        /// <param name="window"></param>
        /// <returns>The EntryDoorSlabDefinition for this window.</returns>
        public EntryDoorSlabDefinition GetEntryDoorSlabDefinition(object window)
        {
            return GetEntryDoorSlabDefinition(window, null);
        }

        /// <summary>
        /// Returns the EntryDoorSlabDefinition for this door size, if there is one available.
        /// </summary>
        /// <param name="window"></param>
        /// <param name="parameters"></param>
        /// <returns>The EntryDoorSlabDefinition for this door size.</returns>
        public EntryDoorSlabDefinition GetEntryDoorSlabDefinition(object window, EntryDoorSlabDefinitionLookupParameters parameters)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorSlabDefinition(
                    connection, null, m_eCurrentSchemaVersion, (AWindow)window, parameters, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Returns all the available EntryDoorSlabDefinitions.
        /// </summary>
        /// <param name="CallWidth">CallWidth of the opening that the unit will replace (answers may not contain a decimal point in them)</param>
        /// <param name="CallHeight">CallHeight of the opening that the unit will replace (answers may not contain a decimal point in them)</param>
        [Obsolete("This function does not support entry door groups. Switch to using the GetEntryDoorSlabDefinitions(EntryDoorSlabDefinitionLookupParameters) overload.", false)]
        public EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(Answer CallWidth, Answer CallHeight)
        {
            return GetEntryDoorSlabDefinitions(CallWidth, CallHeight, 0);
        }

        /// <summary>
        /// Returns all the available EntryDoorSlabDefinitions.
        /// </summary>
        /// <param name="CallWidth">CallWidth of the opening that the unit will replace (answers may not contain a decimal point in them)</param>
        /// <param name="CallHeight">CallHeight of the opening that the unit will replace (answers may not contain a decimal point in them)</param>
        /// <param name="GroupID">The selected entry door group ID: 0 == default entry doors, anything else == entry door groups.</param>
        [Obsolete("This function does not support entry door groups based on nominal slab size, only groups based on the Call Width and Call Height dimensions. Switch to using the GetEntryDoorSlabDefinitions(EntryDoorSlabDefinitionLookupParameters) overload.", false)]
        public EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(Answer CallWidth, Answer CallHeight, int GroupID)
        {
            // The older overloads always look up by call size, never by nominal slab size.
            var parameters = new EntryDoorSlabDefinitionLookupParameters
            {
                CallWidth = CallWidth,
                CallHeight = CallHeight,
                GroupId = GroupID,
                GroupSizeType = EntryDoorGroupSizeType.CallSize
            };

            return GetEntryDoorSlabDefinitions(parameters);
        }

        /// <summary>
        /// Returns all the available EntryDoorSlabDefinitions.
        /// </summary>
        /// <param name="parameters">Identifying parameters for retrieving the slab.</param>
        public EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(EntryDoorSlabDefinitionLookupParameters parameters)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorSlabDefinitions(connection, null, m_eCurrentSchemaVersion, parameters, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Returns the EntryDoorSlabGlassOffsets for the unit that the window represents.
        /// </summary>
        /// <param name="window">The window/unit to load the questions for.</param>
        /// <returns>The available glass offsets for the window and its default entry door group.</returns>
        public EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(object window)
        {
            // The slab definition is resolved first, so the offsets are read for the slab this
            // window maps to. A null slab is passed on as is.
            return GetEntryDoorSlabGlassOffsetGroup(window, GetEntryDoorSlabDefinition(window));
        }

        /// <summary>
        /// Returns the EntryDoorSlabGlassOffsets for the unit that the window represents.
        /// </summary>
        /// <param name="window">The window/unit to load the questions for.</param>
        /// <param name="slabDefinition"></param>
        /// <returns>The available glass offsets for the window and its default entry door group.</returns>
        public EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(object window, EntryDoorSlabDefinition slabDefinition)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorSlabGlassOffsetGroup(connection, null, m_eCurrentSchemaVersion, (AWindow)window, slabDefinition, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Returns the EntryDoorSlabGlassOffset group for an entry door group.
        /// </summary>
        /// <param name="entryDoorGroupId">The entry door group id.</param>
        /// <param name="slabDefinition">The entry door slab definition</param>
        /// <param name="mainGlassAnswer">The main glass answer for the unit</param>
        /// <returns>The available glass offsets for the supplied entry door parameters.</returns>
        public EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(int entryDoorGroupId, EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorSlabGlassOffsetGroup(connection, null, m_eCurrentSchemaVersion, entryDoorGroupId, slabDefinition, mainGlassAnswer, m_oCache, m_oCacheSettings);
            }
        }

        /// <summary>
        /// Returns the entry door group size type (call size or slab size).
        /// </summary>
        /// <param name="groupId">The id of the group.</param>
        /// <returns></returns>
        public EntryDoorGroupSizeType GetEntryDoorGroupSizeType(int groupId)
        {
            using (OnDemandConnection connection = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetEntryDoorGroupSizeType(connection, null, m_eCurrentSchemaVersion, groupId, m_oCache, m_oCacheSettings);
            }
        }

        #endregion EntryDoorSlabDefinitions

        #endregion

        #region TQ Nomenclature Support

        /// <summary>
        /// Prunes the nodes in a product tree that are not valid
        /// </summary>
        /// <param name="tree"></param>
        /// <param name="skipIDs"></param>
        /// <returns></returns>
        public bool PruneNomenclatureProductSearchTree(TreeNodeList tree, HashSet<int> skipIDs)
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.PruneNomenclatureProductSearchTree(connection, null, tree, m_eCurrentSchemaVersion, skipIDs);
            }
        }

        /// <summary>
        /// Returns the basic data for the Assessment Nomenclature Products
        /// </summary>
        /// <returns></returns>
        public List<AssessmentTQProduct> GetAssessmentNomenclatureProducts()
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetAssessmentNomenclatureProducts(connection, m_eCurrentSchemaVersion);
            }
        }

        /// <summary>
        /// Returns all the Touch Quote-Enabled products
        /// </summary>
        /// <returns></returns>
        public List<AssessmentTQProduct> GetTouchQuoteProducts()
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetTouchQuoteProducts(connection, m_eCurrentSchemaVersion);
            }
        }

        /// <summary>
        /// Returns the Touch Quote product id for the given WSID, if any.
        /// </summary>
        public int? GetTouchQuoteProductIdFromWSID(int wsid)
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetTouchQuoteProductIdFromWSID(connection, wsid, m_eCurrentSchemaVersion);
            }
        }

        /// <summary>
        /// Returns the import mapping
        /// </summary>
        /// <returns></returns>
        public string GetImportMapping()
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetImportMapping(connection, m_eCurrentSchemaVersion);
            }
        }

        /// <summary>
        /// Returns all the Windowset filtering for the given Touch Quote Product
        /// </summary>
        /// <param name="productID"></param>
        /// <returns></returns>
        public HashSet<int> GetTouchQuoteProductWindowsetFiltering(int productID)
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetTouchQuoteProductWindowsetFiltering(connection, m_eCurrentSchemaVersion, productID);
            }
        }

        /// <summary>
        /// Returns the basic data for the Touch Quote Product for the given ProductID
        /// </summary>
        /// <param name="productId"></param>
        /// <returns></returns>
        public AssessmentTQProduct GetTouchQuoteInfo(int productId)
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetTouchQuoteInfo(connection, productId);
            }
        }

        /// <summary>
        /// Returns the basic data for the Assessment Nomenclature Product for the given NomenclatureID
        /// </summary>
        /// <param name="NomenclatureID"></param>
        /// <returns></returns>
        public AssessmentTQProduct GetAssessmentNomenclatureInfo(int NomenclatureID)
        {
            using (var connection = GetSQLConnection())
            {
                return DataAccessStatic.GetAssessmentNomenclatureInfo(NomenclatureID, connection, m_eCurrentSchemaVersion);
            }
        }

        /// <summary>
        /// Returns all the nomenclature mapping rules for the given version, reloading them when the version changes.
        /// </summary>
        /// <returns>The mapping rules for the version.</returns>
        public NomenclatureMappingRuleList GetAllNomenclatureMappingRules(int versionID)
        {
            // The rules are cached for a single version. Asking for a different version reloads
            // them. The per-answer cache is cleared at the same time so it cannot keep rules from
            // the old version.
            if (versionID != m_iCachedMappingRuleVersionID)
            {
                using (var connection = GetSQLConnection())
                {
                    m_oCachedMappingRulesPerAnswer = null;
                    m_oCachedMappingRules = DataAccessStatic.GetAllNomenclatureMappingRules(connection, true, null, versionID, m_eCurrentSchemaVersion);
                    // The version is recorded only after the load returns. If the load throws, the
                    // next call retries it.
                    m_iCachedMappingRuleVersionID = versionID;
                }
            }
            return m_oCachedMappingRules;
        }

        #endregion TQ Nomenclature Support
        

    }
}
