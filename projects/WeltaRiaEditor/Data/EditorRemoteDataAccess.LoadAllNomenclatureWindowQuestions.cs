/*
 * Loads and saves the editor's nomenclature data in SQL Server. Each public method opens its own
 * connection from m_sPPlusConnectionString and closes it before returning. The question loaders
 * turn result sets with one row per answer into questions that each hold their answers.
 * LoadNomenclatureRules builds every rule of a version in a first query, then attaches questions,
 * templates and window sets in five more passes, with the private LoadNomenclatureRuleQuestion
 * merging each question-level row into its rule. The save and delete methods either call a stored
 * procedure once per item or, for tree-node mappings, delete and bulk-insert inside one
 * transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Data;
using WeltaRiaEditor.Library;
using System.Text;
using System.Data.Common;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Implements the remote client side of the data access interface
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region IEditorDataAccess Members

        /// <summary>
        /// Rows come one per answer, so a question appears on several rows. The first row for a
        /// question creates it, and every row adds one answer to it. Question order follows the row
        /// order of the procedure.
        /// </summary>
        public FullQuestionList LoadAllNomenclatureWindowQuestions(int nNomenclatureID)
        {
            FullQuestionList returnList;
            FullQuestion newQuestion;
            FullAnswer newAnswer;

            // The list is created before the query runs, so a procedure that returns no rows gives
            // an empty list rather than null.
            returnList = new FullQuestionList();

            // The nested using blocks dispose the reader, then the command, then the connection,
            // including when a cast inside the loop throws and ends the load part way.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetAllNomenclatureWindowQuestions", conn))
                {
                    command.Connection = conn;
                    command.CommandType = CommandType.StoredProcedure;
                    // The parameter name must match the procedure's declared parameter. The
                    // argument is an int variable, so the value overload is chosen and the type is
                    // inferred as Int.
                    command.Parameters.Add(new SqlParameter("@NomenclatureID", nNomenclatureID));

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The direct Guid cast needs a non-null uniqueidentifier column.
                            // DBNull throws InvalidCastException, and the whole load fails rather
                            // than skipping that row.
                            var questionID = (Guid)reader["QuestionID"];
                            // Lookup among the questions already added. For example, rows (Q1,A1),
                            // (Q1,A2), (Q2,A3) give Q1 with two answers and Q2 with one, so a hit
                            // means an earlier row created this question.
                            newQuestion = returnList.FindByID(questionID);
                            if (newQuestion == null)
                            {
                                newQuestion = new FullQuestion();
                                newQuestion.Answers = new FullAnswerList();

                                // This reads the same column as questionID above, so the stored id
                                // equals the one just used for the lookup.
                                newQuestion.QuestionID = (Guid)reader["QuestionID"];
                                newQuestion.BackendName = (string)reader["QuestionBackendName"];
                                newQuestion.DisplayName = (string)reader["QuestionDisplayName"];
                                // Names and QuestionOrder come only from the first row of each
                                // question. Later rows for that question never overwrite them.
                                newQuestion.QuestionOrder = (int)reader["QuestionOrder"];
                                returnList.Add(newQuestion);
                            }

                            // Every row adds a new answer without checking for an existing
                            // AnswerID. If the procedure returns the same answer twice, it appears
                            // twice in the question's list.
                            newAnswer = new FullAnswer();
                            newAnswer.AnswerID = (Guid)reader["AnswerID"];
                            newAnswer.BackendName = (string)reader["AnswerBackendName"];
                            newAnswer.DisplayName = (string)reader["AnswerDisplayName"];
                            newAnswer.AnswerOrder = (int)reader["AnswerOrder"];

                            // Answers is never null here. Every question in returnList was created
                            // by the branch above, and that branch gives it its own
                            // FullAnswerList.
                            newQuestion.Answers.Add(newAnswer);
                        }
                    }
                }
            }
            return returnList;
        }



        /// <summary>
        /// Uses the same per-answer row grouping as LoadAllNomenclatureWindowQuestions. The flag is
        /// passed straight through to the procedure.
        /// </summary>
        public FullQuestionList LoadAllWindowsetWindowQuestions(int nWindowsetID, bool includeUnansweredAnswer)
        {
            FullQuestionList returnList;
            FullQuestion newQuestion;
            FullAnswer newAnswer;

            returnList = new FullQuestionList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetAllWindowsetWindowQuestions", conn))
                {
                    command.Connection = conn;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@WindowsetID", nWindowsetID));
                    // A C# bool is sent as a SQL bit. What including the unanswered answer means
                    // is decided inside the procedure, not in this method.
                    command.Parameters.Add(new SqlParameter("@IncludeUnansweredAnswer", includeUnansweredAnswer));

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var questionID = (Guid)reader["QuestionID"];
                            // The same grouping as the nomenclature loader. A question seen on an
                            // earlier row is reused, and only the answer from this row is added.
                            newQuestion = returnList.FindByID(questionID);
                            if (newQuestion == null)
                            {
                                newQuestion = new FullQuestion();
                                newQuestion.Answers = new FullAnswerList();

                                newQuestion.QuestionID = (Guid)reader["QuestionID"];
                                newQuestion.BackendName = (string)reader["QuestionBackendName"];
                                newQuestion.DisplayName = (string)reader["QuestionDisplayName"];
                                newQuestion.QuestionOrder = (int)reader["QuestionOrder"];
                                returnList.Add(newQuestion);
                            }

                            // Each row yields one new answer, with no duplicate check. The answer
                            // list therefore mirrors the procedure's rows one for one.
                            newAnswer = new FullAnswer();
                            newAnswer.AnswerID = (Guid)reader["AnswerID"];
                            newAnswer.BackendName = (string)reader["AnswerBackendName"];
                            newAnswer.DisplayName = (string)reader["AnswerDisplayName"];
                            newAnswer.AnswerOrder = (int)reader["AnswerOrder"];

                            newQuestion.Answers.Add(newAnswer);
                        }
                    }
                }
            }
            return returnList;
        }


        /// <summary>
        /// Copies the question and answer setup of a nomenclature into the given version, entirely
        /// inside the procedure. This method only passes the two ids and waits for the call to
        /// finish.
        /// </summary>
        public void SaveNewVersionQuestionsAndAnswers(int nNomenclatureID, int nVersionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SaveNewNomenclatureVersionQandA", conn))
                {
                    command.Connection = conn;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@NomenclatureID", nNomenclatureID));
                    command.Parameters.Add(new SqlParameter("@VersionID", nVersionID));
                    // The affected-row count from ExecuteNonQuery is discarded, so a call that
                    // changes nothing looks the same to the caller as one that writes rows.
                    command.ExecuteNonQuery();
                }
            }
        }


        /// <summary>
        /// Returns an empty Nomenclature when no row matches. If several rows match, the last one
        /// wins.
        /// </summary>
        public Nomenclature LoadNomenclature(string strBackendName)
        {
            Nomenclature newNomenclature;

            // The object exists before the query runs. A caller that gets no match receives this
            // instance with its default field values and must check those fields, since null is
            // never returned.
            newNomenclature = new Nomenclature();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetNomenclatureByBackendName", conn))
                {
                    command.Connection = conn;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@BackendName", strBackendName));

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Convert.ToInt32 accepts any numeric column type whose value fits in
                            // an int. DBNull makes it throw InvalidCastException, and a value that
                            // is too large throws OverflowException.
                            newNomenclature.ID = System.Convert.ToInt32(reader["ID"]);
                            // The names are cast directly, so a null DisplayName or BackendName
                            // throws instead of being treated like the nullable columns below.
                            newNomenclature.DisplayName = (string)reader["DisplayName"];
                            newNomenclature.BackendName = (string)reader["BackendName"];
                            // The reader reports SQL NULL as DBNull.Value, not as a C# null, so
                            // the check compares against that value.
                            if (reader["WindowSetID"] != DBNull.Value)
                            {
                                newNomenclature.WindowSetID = System.Convert.ToInt32(reader["WindowSetID"]);
                            }
                            else
                            {
                                // A null window set is stored as 0.
                                newNomenclature.WindowSetID = 0;
                            }
                            
                            // Read once into a local so the column is looked up one time. The enum
                            // cast below does no range check, so a number outside
                            // NomenclatureRoles is kept as is.
                            object nomenclatureRole = reader["NomenclatureRole"];
                            if (nomenclatureRole != DBNull.Value)
                            {
                                // Role is left at its default when the column is null.
                                newNomenclature.Role = (NomenclatureRoles)System.Convert.ToInt32(nomenclatureRole);
                            }
                        }
                    }
                }
            }
            return newNomenclature;
        }

        /// <summary>
        /// Builds one display string per window set, in the order the procedure returns them. An
        /// empty result gives an empty list.
        /// </summary>
        public List<string> LoadAllNomenclatureWindowsets()
        {
            List<string> returnList = new List<string>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("GetAllNomenclatureWindowsets", conn))
                {
                    command.Connection = conn;
                    command.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Converting to Int64 and back to text turns int, bigint or numeric
                            // columns into plain integer text. For example, a stored 12 becomes
                            // "12".
                            string WindowsetID = System.Convert.ToInt64(reader["WindowSetID"]).ToString();
                            // The name is cast directly, so a null NAME throws and ends the load.
                            string NAME = (string)reader["NAME"];

                            // Items are formatted as "id-name", for example "12-Main".
                            returnList.Add(WindowsetID + "-" + NAME);
                        }
                    }
                }
            }
            return returnList;
        }


        /// <summary>
        /// Lists every version of every nomenclature. The highest NomenclatureID comes first, and
        /// within one nomenclature the latest EffectiveFrom comes first, as set by the fixed query
        /// text below.
        /// </summary>
        public List<string> LoadAllNomenclatureVersions()
        {
            // The connection is not in a using block here. The try/finally below is what
            // guarantees it is closed.
            SqlConnection conn = new SqlConnection(m_sPPlusConnectionString);
            List<string> returnList = new List<string>();
            String command = "SELECT ID, DisplayName, EffectiveFrom, NomenclatureID FROM [NomenclatureVersions] ORDER BY NomenclatureID DESC, EffectiveFrom DESC";

            try
            {
                conn.Open();

                // The query has no parameters, so the command is built and run straight from the
                // fixed text.
                SqlDataReader reader = new SqlCommand(command, conn).ExecuteReader();

                while (reader.Read())
                {
                    string ID = System.Convert.ToInt64(reader["ID"]).ToString();
                    // ToString on DBNull gives an empty string, so a null DisplayName yields an
                    // item such as "7 - " instead of throwing, unlike the cast in the window-set
                    // list.
                    string DisplayName = reader["DisplayName"].ToString();

                    // Items are formatted as "id - name", with spaces around the dash, unlike the
                    // window-set list.
                    returnList.Add(ID + " - " + DisplayName);
                }
            }
            finally
            {
                // Runs whether Open, the query or a read throws, so the connection is released on
                // every path.
                conn.Close();
            }

            return returnList;
        }

        /// <summary>
        /// Reports whether any version row carries exactly this backend name. Case sensitivity
        /// follows the column's collation in the database, not this code.
        /// </summary>
        public bool DoesNomenclatureVersionBackendNameExist(string BackendName)
        {
            bool backendNameExists = false;


            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                // The name is sent as a parameter rather than joined into the SQL text.
                string command = "SELECT ID FROM [NomenclatureVersions] WHERE BackendName = @BackendName";
                try
                {
                    conn.Open();

                    using (SqlCommand sqlCommand = new SqlCommand(command, conn))
                    {
                        // A null name is sent as an empty string, because AddWithValue with null
                        // would send no value.
                        sqlCommand.Parameters.AddWithValue("@BackendName", BackendName ?? string.Empty);

                        using (SqlDataReader reader = sqlCommand.ExecuteReader())
                        {
                            // Only the presence of a row matters, so no row is read. Two versions
                            // with the same name still give true.
                            if (reader.HasRows)
                            {
                                backendNameExists = true;
                            }
                        }
                    }


                }
                finally
                {
                    // Close runs here and Dispose runs again at the end of the using block.
                    // Closing an already closed SqlConnection has no effect.
                    conn.Close();
                }
            }
            return backendNameExists;
        }


        /// <summary>
        /// Groups the answer ids of a version by tree node. Duplicate pairs collapse inside the
        /// HashSet, and a version with no rows gives an empty dictionary.
        /// </summary>
        public Dictionary<int, System.Collections.Generic.HashSet<Guid>> GetNomenclatureTreeNodesToAnswers(int versionID)
        {
            // Node ids are keys, and each value set holds that node's answer ids.
            Dictionary<int, HashSet<Guid>> treeNodeAnswerIDLookup = new Dictionary<int, HashSet<Guid>>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("SELECT TreeNodeID, AnswerID FROM NomenclatureTreeNodesToAnswers WHERE VersionID = @VersionID", conn))
                {
                    // AddWithValue infers Int from the C# int, which matches the integer VersionID
                    // filter.
                    command.Parameters.AddWithValue("@VersionID", versionID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Convert.ToInt32 tolerates other integer column types, provided the
                            // value fits in an int.
                            int treeNodeID = Convert.ToInt32(reader["TreeNodeID"]);
                            Guid answerID = (Guid)reader["AnswerID"];

                            HashSet<Guid> mappedAnswerIDs;
                            // Example: rows (5,a), (5,b), (7,a) give {5: {a, b}, 7: {a}}. The set
                            // for a node is created on its first row and reused after that.
                            if (!treeNodeAnswerIDLookup.TryGetValue(treeNodeID, out mappedAnswerIDs))
                            {
                                mappedAnswerIDs = new HashSet<Guid>();
                                treeNodeAnswerIDLookup.Add(treeNodeID, mappedAnswerIDs);
                            }
                            mappedAnswerIDs.Add(answerID);
                        }
                    }
                }
            }

            return treeNodeAnswerIDLookup;
        }


        /// <summary>
        /// Replaces all tree-node mappings of a version: every mapping is deleted first, then the
        /// new list is inserted. An empty list leaves the version with no mappings. The two steps
        /// run in one transaction.
        /// </summary>
        public void SaveNewNomenclatureTreeNodeMappings(List<Tuple<int, Guid>> answerMappings, int versionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Both the delete and every insert batch must join this transaction. SqlCommand
                // throws InvalidOperationException if a command on a connection with a pending
                // local transaction has no Transaction set.
                SqlTransaction transaction = conn.BeginTransaction();

                // Clearing the version's rows first means the inserts below never collide with
                // older mappings for the same version.
                using (SqlCommand command = new SqlCommand("DELETE FROM NomenclatureTreeNodesToAnswers WHERE VersionID = @VersionID", conn, transaction))
                {
                    command.Parameters.AddWithValue("@VersionID", versionID);
                    command.ExecuteNonQuery();
                }

                // Batches hold at most 1000 tuples, the SQL Server limit on rows in one VALUES
                // list. For example, 2500 mappings give offsets 0, 1000 and 2000, with batches of
                // 1000, 1000 and 500. An empty list skips the loop.
                for (int offset = 0; offset < answerMappings.Count; offset += 1000)
                {
                    StringBuilder command = new StringBuilder("INSERT INTO NomenclatureTreeNodesToAnswers (TreeNodeID, VersionID, AnswerID) VALUES ");
                    // Skip and Take pick the slice that starts at the current offset, so each
                    // mapping lands in exactly one batch.
                    foreach (Tuple<int, Guid> mapping in answerMappings.Skip(offset).Take(1000))
                    {
                        // Each tuple becomes "(node,version,'guid')," in a multi-row INSERT. For
                        // example, (5, g) with version 3 gives "(5,3,'g'),".
                        command.Append(String.Format("({0},{1},'{2}'),", mapping.Item1, versionID, mapping.Item2));
                    }
                    // Drops the trailing comma left by the last value tuple.
                    command.Remove(command.Length - 1, 1);

                    // The insert runs inside the same transaction as the delete, so readers
                    // outside it see either the old mappings or the full new set.
                    using (SqlCommand commandToExec = new SqlCommand(command.ToString(), conn, transaction))
                    {
                        commandToExec.ExecuteNonQuery();
                    }
                }
                // Reached only after every batch succeeds. If the delete or an insert throws, the
                // using block closes the connection with the transaction uncommitted, and that
                // rolls it back, so the old mappings remain.
                transaction.Commit();
            }
        }

        /// <summary>
        /// Builds every rule of a version in several passes over one command and connection. The
        /// first pass fills a lookup by rule id, and each later pass attaches its rows to that
        /// lookup. Rows whose rule id is not in the lookup are skipped.
        /// </summary>
        public NomenclatureRuleList LoadNomenclatureRules(int versionID)
        {
            // The list and the dictionary hold the same rule objects. The list keeps the first
            // query's row order for the result, and the dictionary lets later passes find a rule
            // by id.
            NomenclatureRuleList tempList = new NomenclatureRuleList();
            System.Collections.Generic.Dictionary<int, NomenclatureRule> nomenclatureRuleLookup = new System.Collections.Generic.Dictionary<int, NomenclatureRule>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // One command object runs all six queries one after another. Each reader is
                // disposed before CommandText changes, so the connection never has two open
                // readers.
                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = conn;
                    command.CommandType = CommandType.Text;
                    // The parameter is declared once and reused by every query below, since all of
                    // them filter on @VersionID.
                    command.Parameters.Add("@VersionID", System.Data.SqlDbType.Int).Value = versionID;

                    // The LEFT JOINs keep a rule even when its question or answer is gone for this
                    // version. The null columns then mark the rule invalid in place of dropping
                    // it.
                    command.CommandText = @"
                        SELECT rules.ID, rules.RuleOrder, rules.NomenclatureQuestionID, NomQ.BackendName AS NomQuestionBackendName, rules.NomenclatureAnswerID, 
                         NomA.BackendName AS NomAnswerBackendName, NomQ.DisplayName AS NomQuestionDisplayName, NomQ.QuestionOrder, 
                         NomA.DisplayName AS NomAnswerDisplayName, NomA.AnswerOrder
                        FROM NomenclatureMappingRules AS rules
						 LEFT OUTER JOIN NomenclatureQuestions AS NomQ ON rules.NomenclatureQuestionID = NomQ.QuestionID and rules.VersionID = NomQ.VersionID
						 LEFT OUTER JOIN NomenclatureAnswers AS NomA ON rules.NomenclatureAnswerID = NomA.AnswerID and rules.VersionID = NomA.VersionID
						WHERE rules.VersionID = @VersionID";

                    // First pass: creates one rule per mapping-rule row of the version and fills
                    // the order, the nomenclature question and answer, and their names.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            NomenclatureRule currRule = new NomenclatureRule();
                            // ID, RuleOrder and the two nomenclature ids come from the rules table
                            // itself, not from a joined table, so they are cast directly without
                            // null checks.
                            currRule.ID = (int)reader["ID"];
                            currRule.RuleOrder = (int)reader["RuleOrder"];
                            currRule.NomenclatureQuestionID = (Guid)reader["NomenclatureQuestionID"];

                            // Nothing in this method sets Valid to true. A rule keeps whatever
                            // value a new NomenclatureRule starts with, unless one of these checks
                            // clears it.
                            if (reader["NomQuestionBackendName"] == DBNull.Value)
                            {
                                currRule.NomenclatureQuestionBackendName = "*DELETED*";
                                currRule.Valid = false;
                            }
                            else
                            {
                                currRule.NomenclatureQuestionBackendName = (string)reader["NomQuestionBackendName"];
                            }

                            currRule.NomenclatureAnswerID = (Guid)reader["NomenclatureAnswerID"];

                            if (reader["NomAnswerBackendName"] == DBNull.Value)
                            {
                                currRule.NomenclatureAnswerBackendName = "*DELETED*";
                                currRule.Valid = false;
                            }
                            else
                            {
                                currRule.NomenclatureAnswerBackendName = (string)reader["NomAnswerBackendName"];
                            }

                            // A missing question row nulls its backend name, display name and
                            // order together, so all three get placeholders in the same pass, and
                            // each check clears Valid on its own.
                            if (reader["NomQuestionDisplayName"] == DBNull.Value)
                            {
                                currRule.NomenclatureQuestionDisplayName = "*DELETED*";
                                currRule.Valid = false;
                            }
                            else
                            {
                                currRule.NomenclatureQuestionDisplayName = (string)reader["NomQuestionDisplayName"];
                            }

                            if (reader["QuestionOrder"] == DBNull.Value)
                            {
                                // -1 stands in for the order of a question that is gone. The rule
                                // is still returned but marked invalid.
                                currRule.NomenclatureQuestionOrder = -1;
                                currRule.Valid = false;
                            }
                            else
                            {
                                currRule.NomenclatureQuestionOrder = (int)reader["QuestionOrder"];
                            }

                            if (reader["NomAnswerDisplayName"] == DBNull.Value)
                            {
                                currRule.NomenclatureAnswerDisplayName = "*DELETED*";
                                currRule.Valid = false;
                            }
                            else
                            {
                                currRule.NomenclatureAnswerDisplayName = (string)reader["NomAnswerDisplayName"];
                            }

                            if (reader["AnswerOrder"] == DBNull.Value)
                            {
                                currRule.NomenclatureAnswerOrder = -1;
                                currRule.Valid = false;
                            }
                            else
                            {
                                currRule.NomenclatureAnswerOrder = (int)reader["AnswerOrder"];
                            }

                            // The rule goes into the result before any of its mappings are loaded.
                            // The later passes fill it in through the shared object.
                            tempList.Add(currRule);
                            // Dictionary.Add throws on a repeated ID, so the query must return
                            // each rule id only once.
                            nomenclatureRuleLookup.Add(currRule.ID, currRule);
                        }
                    }

                    //Load *Window Level* Questions and Answers
                    command.CommandText = @" 
						SELECT RtoA.RuleID,
                         RtoA.QuestionID, Q.BackendName AS QuestionBackendName, 
                         Q.DisplayName AS QuestionDisplayName, Q.GroupID, RtoA.AnswerID, A.BackendName AS AnswerBackendName, A.DisplayName AS AnswerDisplayName
						FROM NomenclatureMappingRulesToAnswers AS RtoA
						 LEFT OUTER JOIN Questions AS Q ON Q.QuestionID = RtoA.QuestionID
						 LEFT OUTER JOIN Answers AS A ON A.AnswerID = RtoA.AnswerID
						WHERE RtoA.VersionID = @VersionID";

                    // Second pass: window-level mappings. The question and answer ids come from
                    // the mapping table, and the names come from the Questions and Answers tables.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Column 0 is RuleID in every pass below, and GetInt32 needs it to be
                            // a non-null int.
                            int ruleId = reader.GetInt32(0);
                            NomenclatureRule currRule;
                            // A RuleID missing from the first pass is skipped silently, so mapping
                            // rows whose rule was not loaded leave no trace in the result.
                            if (nomenclatureRuleLookup.TryGetValue(ruleId, out currRule))
                            {
                                // The open reader is handed over while it sits on the current row.
                                // The helper reads only that row, by column alias, and does not
                                // advance it.
                                LoadNomenclatureRuleQuestion(currRule, reader, QuestionLevel.WindowQuestions);
                            }
                        }
                    }


                    //Load Wrapping Questions and Answers
                    command.CommandText = @"
						SELECT RtoA.RuleID,
						 RtoA.QuestionID, Q.BackendName AS QuestionBackendName, 
                         Q.DisplayName AS QuestionDisplayName, Q.GroupID, RtoA.AnswerID, A.BackendName AS AnswerBackendName, A.DisplayName AS AnswerDisplayName
						FROM NomenclatureMappingRulesToWrappingAnswers AS RtoA
						 LEFT OUTER JOIN WrappingQuestions AS Q ON Q.QuestionID = RtoA.QuestionID
						 LEFT OUTER JOIN WrappingAnswers AS A ON A.AnswerID = RtoA.AnswerID
						WHERE RtoA.VersionID = @VersionID";

                    // Third pass: wrapping mappings. The column aliases match the window pass so
                    // the same helper can read them.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int ruleId = reader.GetInt32(0);
                            NomenclatureRule currRule;
                            if (nomenclatureRuleLookup.TryGetValue(ruleId, out currRule))
                            {
                                LoadNomenclatureRuleQuestion(currRule, reader, QuestionLevel.WrappingQuestions);
                            }
                        }
                    }


                    //Load Layout Questions and Answers
                    command.CommandText = @" 
						SELECT RtoA.RuleID,
						 RtoA.QuestionID, Q.BackendName AS QuestionBackendName, 
                         Q.DisplayName AS QuestionDisplayName, 0 AS GroupID, RtoA.AnswerID, A.BackendName AS AnswerBackendName, A.DisplayName AS AnswerDisplayName
						FROM NomenclatureMappingRulesToLayoutAnswers AS RtoA
						 LEFT OUTER JOIN LayoutQuestions AS Q ON Q.QuestionID = RtoA.QuestionID
						 LEFT OUTER JOIN LayoutAnswers AS A ON A.AnswerID = RtoA.AnswerID
						WHERE RtoA.VersionID = @VersionID";

                    // Fourth pass: layout mappings, whose query supplies a literal GroupID of 0
                    // because this select takes no group column from its tables.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int ruleId = reader.GetInt32(0);
                            NomenclatureRule currRule;
                            if (nomenclatureRuleLookup.TryGetValue(ruleId, out currRule))
                            {
                                LoadNomenclatureRuleQuestion(currRule, reader, QuestionLevel.WindowSetLayoutQuestions);
                            }
                        }
                    }


                    //Load Grille Questions and Answers
                    command.CommandText = @"
                        SELECT RtoA.RuleID,
                         QG.GQGID as GroupID, 
                         Q.GQID as QuestionID,
                         Q.BackendName as QuestionBackendName, 
                         Q.DisplayName as QuestionDisplayName, 
                         A.AnswerID,
                         A.AnswerBackendName, 
                         A.AnswerDisplayName
                        FROM (
                          SELECT 0 as GrilleQuestionType, VersionID, RuleID, GrilleAppID AS AnswerID
                          FROM NomenclatureMappingRulesToGrilleApps
                          UNION
                          SELECT 1 as GrilleQuestionType, VersionID, RuleID, GrillePatternID AS AnswerID
                          FROM NomenclatureMappingRulesToGrillePatterns   
                         ) AS RtoA
                         LEFT JOIN (
                          SELECT  
                           0 as GrilleQuestionType,
                           GA.GAI as AnswerID,
                           GA.DisplayName as AnswerBackendName,
                           GA.DisplayName as AnswerDisplayName,
                           GA.GrilleAppOrder as AnswerOrder
                          FROM GrilleApp GA
                          UNION
                          SELECT
                           1 as GrilleQuestionType,
                           GP.GPI as AnswerID,
                           GP.BackendName as AnswerBackendName,
                           GP.DisplayName as AnswerDisplayName,
                           GP.GrillePatternOrder as AnswerOrder
                          FROM GrillePattern GP
                         ) A ON RtoA.AnswerID = A.AnswerID AND RtoA.GrilleQuestionType = A.GrilleQuestionType
                         LEFT JOIN GrilleQuestions Q ON Q.GrilleQuestionType = A.GrilleQuestionType
                         LEFT JOIN (SELECT TOP 1 * FROM GrilleQuestionGroup ORDER BY GQGOrder) QG ON 1=1
                        WHERE RtoA.VersionID = @VersionID";
                    // Fifth pass: grille mappings. The query unions app mappings (type 0) and
                    // pattern mappings (type 1) into one answer shape and joins the question of
                    // the matching type. It attaches the first group by GQGOrder to every row, so
                    // all grille questions in a rule share one GroupID.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int ruleId = reader.GetInt32(0);
                            NomenclatureRule currRule;
                            if (nomenclatureRuleLookup.TryGetValue(ruleId, out currRule))
                            {
                                // Here QuestionID is Q.GQID from a LEFT JOIN, so a grille row with
                                // no matching question arrives with a null QuestionID and the
                                // helper ignores it.
                                LoadNomenclatureRuleQuestion(currRule, reader, QuestionLevel.GrillesParentGroup);
                            }
                        }
                    }


                    //Load Templates
                    command.CommandText = @"
                        SELECT RtoT.RuleID, RtoT.TemplateID, RtoT.TemplateType, T.BackendName, T.DisplayName, T.Active
                        FROM NomenclatureMappingRulesToTemplates AS RtoT
                        LEFT OUTER JOIN Templates AS T ON T.ID = RtoT.TemplateID AND T.Type = 1
                        WHERE RtoT.VersionID = @VersionID";


                    // Sixth pass: templates. The join keeps only templates with Type = 1, so a
                    // mapping to a template of any other type finds no row and gets placeholder
                    // names.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int ruleId = reader.GetInt32(0);
                            NomenclatureRule currRule;
                            if (nomenclatureRuleLookup.TryGetValue(ruleId, out currRule))
                            {
                                // A template already attached to this rule is not added a second
                                // time.
                                Template currTemplate = currRule.MappedTemplates.GetByID((int)reader["TemplateID"]);
                                if (currTemplate == null)
                                {
                                    currTemplate = new Template();
                                    currTemplate.ID = (int)reader["TemplateID"];
                                    // The cast through byte needs a tinyint column. The enum cast
                                    // that follows does no range check.
                                    currTemplate.Type = (TemplateTypes)(byte)reader["TemplateType"];

                                    if (reader["BackendName"] == DBNull.Value)
                                    {
                                        currTemplate.BackendName = "*DELETED*";
                                        currRule.Valid = false;
                                    }
                                    else
                                    {
                                        currTemplate.BackendName = (string)reader["BackendName"];
                                    }

                                    if (reader["DisplayName"] == DBNull.Value)
                                    {
                                        currTemplate.DisplayName = "*DELETED*";
                                        currRule.Valid = false;
                                    }
                                    else
                                    {
                                        currTemplate.DisplayName = (string)reader["DisplayName"];
                                    }

                                    if (reader["Active"] == DBNull.Value)
                                    {
                                        // Active defaults to true when the template row is
                                        // missing, but the rule is still marked invalid.
                                        currTemplate.Active = true;
                                        currRule.Valid = false;
                                    }
                                    else
                                    {
                                        currTemplate.Active = (bool)reader["Active"];
                                    }

                                    currRule.MappedTemplates.Add(currTemplate);
                                }
                            }
                        }
                    }

                    //Load WindowSets
                    command.CommandText = @"
                        SELECT RtoW.RuleID, RtoW.WindowSetID, W.NAME
                        FROM NomenclatureMappingRulesToWindowSets AS RtoW
                        LEFT OUTER JOIN WindowSets AS W ON W.WindowSetID = RtoW.WindowSetID
                        WHERE RtoW.VersionID = @VersionID";

                    // Last pass: window sets. Only the id and the name are loaded for each mapped
                    // window set.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int ruleId = reader.GetInt32(0);
                            NomenclatureRule currRule;
                            if (nomenclatureRuleLookup.TryGetValue(ruleId, out currRule))
                            {
                                // Each window set is attached to the rule only once. A missing
                                // name shows as "*DELETED*".
                                WindowSet currWindowset = currRule.MappedWindowSets.FindByID((int)reader["WindowSetID"]);
                                if (currWindowset == null)
                                {
                                    currWindowset = new WindowSet();
                                    // The id comes from the mapping table, so it is present even
                                    // when the window set row is gone and only its name is
                                    // missing.
                                    currWindowset.WindowSetID = (int)reader["WindowSetID"];
                                    if (reader["NAME"] == DBNull.Value)
                                    {
                                        currWindowset.stext = "*DELETED*";
                                        currRule.Valid = false;
                                    }
                                    else
                                    {
                                        currWindowset.stext = (string)reader["NAME"];
                                    }
                                    currRule.MappedWindowSets.Add(currWindowset);
                                }
                            }
                        }
                    }
                }
            }
            // The first query has no ORDER BY, so the list follows the order the server returned
            // rows. RuleOrder is carried on each rule but not used to sort here.
            return tempList;
        }


        /// <summary>
        /// Merges one joined row into the rule's question/answer tree. Several rows can name the
        /// same question, so an existing question is reused and only its new answers are added. Any
        /// missing joined name marks the rule invalid and shows "*DELETED*" in its place.
        /// </summary>
        private void LoadNomenclatureRuleQuestion(NomenclatureRule rule, SqlDataReader ruleReader, QuestionLevel questionLevel)
        {

            // Every query that feeds this helper must alias its columns to these names. The grille
            // query, for example, renames GQID to QuestionID and GQGID to GroupID.
            const string QUESTION_ID = "QuestionID";
            const string QUESTION_BACKENDNAME = "QuestionBackendName";
            const string QUESTION_DISPLAYNAME = "QuestionDisplayName";
            const string QUESTION_GROUPID = "GroupID";

            const string ANSWER_ID = "AnswerID";
            const string ANSWER_BACKENDNAME = "AnswerBackendName";
            const string ANSWER_DISPLAYNAME = "AnswerDisplayName";


            // A row whose QuestionID is null adds nothing to the rule and does not change Valid.
            if (ruleReader[QUESTION_ID] != DBNull.Value)
            {
                FullQuestion currQuestion = new FullQuestion();
                currQuestion.Level = questionLevel;

                // Levels whose tables key questions by int convert the id through IntIDToGuid, so
                // every level can be compared by Guid. If the value cannot be parsed, TryParse
                // leaves 0 and that 0 is the value converted.
                if (questionLevel.IsQuestionIDInt)
                {
                    int iID = 0;
                    // Going through ToString lets any numeric or text column parse the same way.
                    // For example, a stored 42 becomes "42", then 42, then IntIDToGuid(42,
                    // questionLevel).
                    Int32.TryParse(ruleReader[QUESTION_ID].ToString(), out iID);
                    currQuestion.QuestionID = IntIDToGuid(iID, questionLevel);
                }
                else
                {
                    // Levels with Guid keys must supply a uniqueidentifier here, or the cast
                    // throws.
                    currQuestion.QuestionID = (Guid)ruleReader[QUESTION_ID];
                }

                if (ruleReader[QUESTION_GROUPID] != DBNull.Value)
                {
                    // The group id follows the level's own id type. The layout query always
                    // selects 0 as GroupID, so layout questions take this int branch whenever that
                    // level's type is Int.
                    if (questionLevel.TableGroupIDEntityType != SqlDbType.Int)
                    {
                        // The Guid constructor throws FormatException when the text is not a valid
                        // Guid, so non-int levels need a Guid-typed group column.
                        currQuestion.GroupID = new Guid(ruleReader[QUESTION_GROUPID].ToString());
                    }
                    else
                    {
                        int iGroupID = 0;
                        // A group id that fails to parse becomes 0 and is then converted as 0.
                        Int32.TryParse(ruleReader[QUESTION_GROUPID].ToString(), out iGroupID);
                        currQuestion.GroupID = IntIDToGuid(iGroupID, questionLevel);
                    }
                }

                // The lookup goes by level plus ids, so the level and group id must be set before
                // it. Once a question is found, its names are not read again from later rows.
                FullQuestion foundQuestion = rule.MappedQuestions.FindByLevelAndIDs(currQuestion);
                if (foundQuestion != null)
                {
                    // The freshly built object is dropped, and the stored question, with its names
                    // and answer list, is used for the answer below.
                    currQuestion = foundQuestion;
                }
                else
                {
                    if (ruleReader[QUESTION_BACKENDNAME] == DBNull.Value)
                    {
                        currQuestion.BackendName = "*DELETED*";
                        rule.Valid = false;
                    }
                    else
                    {
                        currQuestion.BackendName = (string)ruleReader[QUESTION_BACKENDNAME];
                    }

                    if (ruleReader[QUESTION_DISPLAYNAME] == DBNull.Value)
                    {
                        currQuestion.DisplayName = "*DELETED*";
                        rule.Valid = false;
                    }
                    else
                    {
                        currQuestion.DisplayName = (string)ruleReader[QUESTION_DISPLAYNAME];
                    }
                    // Only a new question gets a fresh answer list. A found one keeps the answers
                    // gathered from earlier rows.
                    currQuestion.Answers = new FullAnswerList();

                    rule.MappedQuestions.Add(currQuestion);
                }

                // This instance is used only in the missing-answer branch. The other branch
                // replaces it with a found or newly built answer.
                FullAnswer currAnswer = new FullAnswer();
                // A missing answer row becomes one Guid.Empty "*DELETED*" placeholder per
                // question. The FindByID check keeps repeated missing rows from adding duplicates.
                if (ruleReader[ANSWER_ID] == DBNull.Value)
                {
                    if (currQuestion.Answers.FindByID(Guid.Empty) == null)
                    {
                        currAnswer.AnswerID = Guid.Empty;
                        currAnswer.BackendName = "*DELETED*";
                        // Only BackendName gets the placeholder. DisplayName stays at whatever
                        // default a new FullAnswer has.
                        currQuestion.Answers.Add(currAnswer);

                        // Valid is cleared only when the placeholder is first added. Later missing
                        // rows for the same question find it already false.
                        rule.Valid = false;
                    }
                }
                else
                {
                    Guid answerID;
                    int iAnswerID = 0;
                    if (questionLevel.IsAnswerIDInt)
                    {
                        // Uses the same int-to-Guid conversion as the question id, so the answer
                        // ids found here match what FindByID expects.
                        Int32.TryParse(ruleReader[ANSWER_ID].ToString(), out iAnswerID);
                        answerID = IntIDToGuid(iAnswerID, questionLevel);
                    }
                    else
                    {
                        answerID = (Guid)ruleReader[ANSWER_ID];
                    }

                    // Deduplicates answers within one question. Two rows naming the same question
                    // and answer for one rule leave a single answer, with names from the first
                    // row.
                    currAnswer = currQuestion.Answers.FindByID(answerID);
                    if (currAnswer == null)
                    {
                        currAnswer = new FullAnswer();
                        currAnswer.AnswerID = answerID;
                        if (ruleReader[ANSWER_BACKENDNAME] == DBNull.Value)
                        {
                            currAnswer.BackendName = "*DELETED*";
                            rule.Valid = false;
                        }
                        else
                        {
                            currAnswer.BackendName = (string)ruleReader[ANSWER_BACKENDNAME];
                        }

                        if (ruleReader[ANSWER_DISPLAYNAME] == DBNull.Value)
                        {
                            currAnswer.DisplayName = "*DELETED*";
                            rule.Valid = false;
                        }
                        else
                        {
                            currAnswer.DisplayName = (string)ruleReader[ANSWER_DISPLAYNAME];
                        }

                        // New answers are added in row order, so a question's answers follow the
                        // order the query returned them.
                        currQuestion.Answers.Add(currAnswer);
                    }
                }
            }
        }

        /// <summary>
        /// Runs the same procedure as DeleteNomenclatureRules, but with the flag set to 1, so only
        /// the rule's mapping records are removed. The caller owns the connection and it must be
        /// open.
        /// </summary>
        private void DeleteMappingRecords(SqlConnection conn, int ruleID)
        {
            // Shares the procedure name with DeleteNomenclatureRules. Only the flag value differs
            // between the two.
            const string SPROC = "DeleteNomenclatureRule";

            // The collection initializer calls Parameters.Add(name, type) for each entry, which
            // declares the parameters without values.
            SqlCommand command = new SqlCommand(SPROC, conn)
            {
                Connection = conn,
                CommandType = CommandType.StoredProcedure,
                Parameters =
				{
					{"@RuleID", SqlDbType.Int},
					{"@DeleteMappingRecordsOnly", SqlDbType.Bit}
				}
            };

            // Values are set after construction because the initializer entries carry only the
            // name and the SQL type.
            command.Parameters["@RuleID"].Value = ruleID;
            command.Parameters["@DeleteMappingRecordsOnly"].Value = 1;

            // Runs on the caller's connection and sends no transaction of its own.
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// The flag is 0, so each rule is deleted in full rather than only its mappings. Each call
        /// is separate, so if one fails, the rules before it stay deleted.
        /// </summary>
        public void DeleteNomenclatureRules(List<int> deletedIDList)
        {
            // An empty list still opens and closes a connection but makes no procedure call.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                const string SPROC = "DeleteNomenclatureRule";

                SqlCommand command = new SqlCommand(SPROC, conn);
                command.Connection = conn;
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                command.Parameters.Add("@DeleteMappingRecordsOnly", SqlDbType.Bit);
                // The flag is set once outside the loop. Only @RuleID changes between calls.
                command.Parameters["@DeleteMappingRecordsOnly"].Value = 0;

                foreach (int ruleID in deletedIDList)
                {
                    command.Parameters["@RuleID"].Value = ruleID;
                    // The same command object and its parameter collection are reused for every
                    // id, and the call is made once per rule.
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Sends one call per rule and marks each rule Clean right after its own call. If a call
        /// fails, the rules before it are already saved and clean, and the rest stay dirty.
        /// </summary>
        public void SaveNomenclatureRuleOrder(NomenclatureRuleList ruleList, int versionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                const string SPROC = "SaveNomenclatureRuleOrder";

                SqlCommand command = new SqlCommand(SPROC, conn);
                command.Connection = conn;
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                command.Parameters.Add("@RuleOrder", System.Data.SqlDbType.Int);


                // Every rule in the list is sent, whatever its current Dirty state, and each is
                // sent once in list order.
                foreach (NomenclatureRule rule in ruleList)
                {
                    command.Parameters["@RuleID"].Value = rule.ID;
                    // RuleOrder is sent as the rule holds it, so any renumbering has to be done on
                    // the list before this call.
                    command.Parameters["@RuleOrder"].Value = rule.RuleOrder;
                    command.ExecuteNonQuery();

                    // Cleared only after its own call returns, so a throwing call leaves this rule
                    // and every later one dirty.
                    rule.Dirty = NomenclatureRule.DirtyStatus.None;
                }
            }
        }
        #endregion
    }
}
