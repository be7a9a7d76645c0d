/*
 * Loads and saves the editor's nomenclature data in SQL Server through m_sPPlusConnectionString.
 * Discounts come from a separate BrabeRen database, and brand checks run against each brand's own
 * database. SaveNomenclatureRules saves each rule through a stored procedure. It then sends the
 * rule's mapped answers, grilles, window sets and templates to one mapping procedure per kind, and
 * writes new rule IDs back into the rule objects. The barebone loaders each build a query and pass
 * it to LoadBareboneQuestions, which turns the flat joined rows into groups, questions and
 * answers. Integer-keyed tables get synthetic Guids from IntIDToGuid, and Guid2IntID recovers the
 * integer when grille mappings are saved.
 */
#region Imports
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Brands;
using WeltaRiaEditor.ClientDiscounts;
#endregion
namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Synchronize Nomenclature Rules
        /// <summary>
        /// Saves every rule in ruleList under versionID on one connection. Rules are handled in
        /// list order: for each one, the old mapping rows are cleared, the rule row is saved, and
        /// then one insert runs per mapped answer, grille, window set or template. A rule with ID
        /// -1 receives the ID the database generates, and a rule is marked not dirty only after all
        /// its mappings are written. If a call throws, the rules already handled stay written and
        /// marked clean, while the rest keep their earlier state.
        /// </summary>
        public void SaveNomenclatureRules(NomenclatureRuleList ruleList, int versionID)
        {
            using (SqlConnection sqlConn
                = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlConn.Open();

                // All eight commands are built once before the loop, and only their parameter
                // values change per rule and per answer. Each procedure's parameter list here must
                // therefore match its signature in the database.
                SqlCommand insertRuleCmd = new SqlCommand("SaveNomenclatureRule", sqlConn);
                insertRuleCmd.Connection = sqlConn;
                insertRuleCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertRuleCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertRuleCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertRuleCmd.Parameters.Add("@RuleOrder", System.Data.SqlDbType.Int);
                insertRuleCmd.Parameters.Add("@NomenclatureQuestionID", System.Data.SqlDbType.UniqueIdentifier);
                insertRuleCmd.Parameters.Add("@NomenclatureAnswerID", System.Data.SqlDbType.UniqueIdentifier);
                insertRuleCmd.Parameters.Add("@NewRuleID", System.Data.SqlDbType.Int);

                // The general, wrapping and layout answer mappings share the same columns, except
                // that the layout procedure takes no @GroupID. The grille, template and window-set
                // mappings carry only integer keys.
                SqlCommand insertRuleAnswerMapCmd = new SqlCommand("SaveNomenclatureRuleAnswerMapping", sqlConn);
                insertRuleAnswerMapCmd.Connection = sqlConn;
                insertRuleAnswerMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertRuleAnswerMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertRuleAnswerMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertRuleAnswerMapCmd.Parameters.Add("@QuestionID", System.Data.SqlDbType.UniqueIdentifier);
                insertRuleAnswerMapCmd.Parameters.Add("@AnswerID", System.Data.SqlDbType.UniqueIdentifier);
                insertRuleAnswerMapCmd.Parameters.Add("@GroupID", System.Data.SqlDbType.UniqueIdentifier);
                insertRuleAnswerMapCmd.Parameters.Add("@QuestionOrder", System.Data.SqlDbType.Int);

                SqlCommand insertWrappingAnswerRuleAnswerMapCmd = new SqlCommand("SaveNomenclatureRuleWrappingAnswerMapping", sqlConn);
                insertWrappingAnswerRuleAnswerMapCmd.Connection = sqlConn;
                insertWrappingAnswerRuleAnswerMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertWrappingAnswerRuleAnswerMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertWrappingAnswerRuleAnswerMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertWrappingAnswerRuleAnswerMapCmd.Parameters.Add("@QuestionID", System.Data.SqlDbType.UniqueIdentifier);
                insertWrappingAnswerRuleAnswerMapCmd.Parameters.Add("@AnswerID", System.Data.SqlDbType.UniqueIdentifier);
                insertWrappingAnswerRuleAnswerMapCmd.Parameters.Add("@GroupID", System.Data.SqlDbType.UniqueIdentifier);
                insertWrappingAnswerRuleAnswerMapCmd.Parameters.Add("@QuestionOrder", System.Data.SqlDbType.Int);

                SqlCommand insertLayoutAnswerRuleAnswerMapCmd = new SqlCommand("SaveNomenclatureRuleLayoutAnswerMapping", sqlConn);
                insertLayoutAnswerRuleAnswerMapCmd.Connection = sqlConn;
                insertLayoutAnswerRuleAnswerMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertLayoutAnswerRuleAnswerMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertLayoutAnswerRuleAnswerMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertLayoutAnswerRuleAnswerMapCmd.Parameters.Add("@QuestionID", System.Data.SqlDbType.UniqueIdentifier);
                insertLayoutAnswerRuleAnswerMapCmd.Parameters.Add("@AnswerID", System.Data.SqlDbType.UniqueIdentifier);
                insertLayoutAnswerRuleAnswerMapCmd.Parameters.Add("@QuestionOrder", System.Data.SqlDbType.Int);

                SqlCommand insertGrillePatternRuleMapCmd = new SqlCommand("SaveNomenclatureRuleGrillePatternMapping", sqlConn);
                insertGrillePatternRuleMapCmd.Connection = sqlConn;
                insertGrillePatternRuleMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertGrillePatternRuleMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertGrillePatternRuleMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertGrillePatternRuleMapCmd.Parameters.Add("@GrillePatternID", System.Data.SqlDbType.Int);

                SqlCommand insertGrilleAppRuleMapCmd = new SqlCommand("SaveNomenclatureRuleGrilleAppMapping", sqlConn);
                insertGrilleAppRuleMapCmd.Connection = sqlConn;
                insertGrilleAppRuleMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertGrilleAppRuleMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertGrilleAppRuleMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertGrilleAppRuleMapCmd.Parameters.Add("@GrilleAppID", System.Data.SqlDbType.Int);

                SqlCommand insertTemplateRuleMapCmd = new SqlCommand("SaveNomenclatureRuleTemplateMapping", sqlConn);
                insertTemplateRuleMapCmd.Connection = sqlConn;
                insertTemplateRuleMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertTemplateRuleMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertTemplateRuleMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertTemplateRuleMapCmd.Parameters.Add("@TemplateType", System.Data.SqlDbType.TinyInt);
                insertTemplateRuleMapCmd.Parameters.Add("@TemplateID", System.Data.SqlDbType.Int);

                SqlCommand insertWindowSetRuleMapCmd = new SqlCommand("SaveNomenclatureRuleWindowSetMapping", sqlConn);
                insertWindowSetRuleMapCmd.Connection = sqlConn;
                insertWindowSetRuleMapCmd.CommandType = System.Data.CommandType.StoredProcedure;
                insertWindowSetRuleMapCmd.Parameters.Add("@VersionID", System.Data.SqlDbType.Int);
                insertWindowSetRuleMapCmd.Parameters.Add("@RuleID", System.Data.SqlDbType.Int);
                insertWindowSetRuleMapCmd.Parameters.Add("@WindowSetID", System.Data.SqlDbType.Int);

                // The version is the same for every rule, so it is bound once. Values set later
                // inside the loop also carry over from one iteration to the next until they are
                // overwritten.
                insertRuleCmd.Parameters["@VersionID"].Value = versionID;
                insertRuleAnswerMapCmd.Parameters["@VersionID"].Value = versionID;
                insertWrappingAnswerRuleAnswerMapCmd.Parameters["@VersionID"].Value = versionID;
                insertLayoutAnswerRuleAnswerMapCmd.Parameters["@VersionID"].Value = versionID;
                insertGrillePatternRuleMapCmd.Parameters["@VersionID"].Value = versionID;
                insertGrilleAppRuleMapCmd.Parameters["@VersionID"].Value = versionID;
                insertTemplateRuleMapCmd.Parameters["@VersionID"].Value = versionID;
                insertWindowSetRuleMapCmd.Parameters["@VersionID"].Value = versionID;

                // Each rule gets its own complete delete, insert and mapping cycle before the next
                // rule starts, so a failure part-way through leaves the later rules untouched.
                foreach (NomenclatureRule rule in ruleList)
                {
                    // The rule's existing mapping rows are cleared before any insert, so a re-save
                    // replaces its mappings instead of adding to them. For a new rule this call
                    // receives -1 as the ID.
                    DeleteMappingRecords(sqlConn, rule.ID);

                    insertRuleCmd.Parameters["@RuleID"].Value = rule.ID;
                    insertRuleCmd.Parameters["@RuleOrder"].Value = rule.RuleOrder;
                    insertRuleCmd.Parameters["@NomenclatureQuestionID"].Value = rule.NomenclatureQuestionID;
                    insertRuleCmd.Parameters["@NomenclatureAnswerID"].Value = rule.NomenclatureAnswerID;
                    // @NewRuleID is the only output parameter. Its value is read only when the
                    // rule's ID was -1.
                    insertRuleCmd.Parameters["@NewRuleID"].Direction = System.Data.ParameterDirection.Output;
                    insertRuleCmd.ExecuteNonQuery();

                    // An ID of -1 marks a rule that does not yet exist in the database. Its
                    // generated ID is read back from @NewRuleID and stored on the rule, so a later
                    // save of the same object passes the real ID. If the procedure leaves
                    // @NewRuleID null, ToString gives an empty string and int.Parse throws a
                    // FormatException.
                    int currentRuleId = rule.ID;
                    if (currentRuleId == -1)
                    {
                        currentRuleId = int.Parse(insertRuleCmd.Parameters["@NewRuleID"].Value.ToString());
                        rule.ID = currentRuleId;
                    }

                    // Every mapping command is keyed to the resolved ID, which for a new rule is
                    // the generated value rather than -1.
                    insertRuleAnswerMapCmd.Parameters["@RuleID"].Value = currentRuleId;
                    insertWrappingAnswerRuleAnswerMapCmd.Parameters["@RuleID"].Value = currentRuleId;
                    insertLayoutAnswerRuleAnswerMapCmd.Parameters["@RuleID"].Value = currentRuleId;
                    insertGrillePatternRuleMapCmd.Parameters["@RuleID"].Value = currentRuleId;
                    insertGrilleAppRuleMapCmd.Parameters["@RuleID"].Value = currentRuleId;
                    insertTemplateRuleMapCmd.Parameters["@RuleID"].Value = currentRuleId;
                    insertWindowSetRuleMapCmd.Parameters["@RuleID"].Value = currentRuleId;

                    // The question's Level decides which mapping procedure is used. Within each
                    // branch, one row is inserted per answer, so a question with no answers writes
                    // nothing.
                    foreach (FullQuestion mappedQuestion in rule.MappedQuestions)
                    {
                        // Wrapping answers keep their question, group and order alongside the
                        // answer ID.
                        if (mappedQuestion.Level == QuestionLevel.WrappingQuestions)
                        {
                            foreach (FullAnswer mappedAnswer in mappedQuestion.Answers)
                            {
                                insertWrappingAnswerRuleAnswerMapCmd.Parameters["@QuestionID"].Value = mappedQuestion.QuestionID;
                                insertWrappingAnswerRuleAnswerMapCmd.Parameters["@AnswerID"].Value = mappedAnswer.AnswerID;
                                insertWrappingAnswerRuleAnswerMapCmd.Parameters["@GroupID"].Value = mappedQuestion.GroupID;
                                insertWrappingAnswerRuleAnswerMapCmd.Parameters["@QuestionOrder"].Value = mappedQuestion.QuestionOrder;

                                insertWrappingAnswerRuleAnswerMapCmd.ExecuteNonQuery();
                            }
                        }
                        else if (mappedQuestion.Level == QuestionLevel.WindowSetLayoutQuestions)
                        {
                            // Layout answers store the question, answer and order but no group,
                            // because the layout procedure has no @GroupID parameter.
                            foreach (FullAnswer mappedAnswer in mappedQuestion.Answers)
                            {
                                insertLayoutAnswerRuleAnswerMapCmd.Parameters["@QuestionID"].Value = mappedQuestion.QuestionID;
                                insertLayoutAnswerRuleAnswerMapCmd.Parameters["@AnswerID"].Value = mappedAnswer.AnswerID;
                                insertLayoutAnswerRuleAnswerMapCmd.Parameters["@QuestionOrder"].Value = mappedQuestion.QuestionOrder;

                                insertLayoutAnswerRuleAnswerMapCmd.ExecuteNonQuery();
                            }
                        }
                        else if (mappedQuestion.Level == QuestionLevel.GrillesParentGroup)
                        {
                            // Grille questions are told apart only by an exact, case-sensitive
                            // backend name. "Grille Pattern" goes to the pattern mapping, and any
                            // other name goes to the grille-app mapping. These rows store only the
                            // integer ID, not the question or group.
                            if (mappedQuestion.BackendName == "Grille Pattern")
                            {
                                foreach (FullAnswer mappedAnswer in mappedQuestion.Answers)
                                {
                                    // The answer Guid is expected to hold its integer ID in bytes
                                    // 12 to 15, as IntIDToGuid builds it. Guid2IntID reads just
                                    // those four bytes.
                                    insertGrillePatternRuleMapCmd.Parameters["@GrillePatternID"].Value = Guid2IntID(mappedAnswer.AnswerID);
                                    insertGrillePatternRuleMapCmd.ExecuteNonQuery();
                                }
                            }
                            else
                            {
                                foreach (FullAnswer mappedAnswer in mappedQuestion.Answers)
                                {
                                    insertGrilleAppRuleMapCmd.Parameters["@GrilleAppID"].Value = Guid2IntID(mappedAnswer.AnswerID);
                                    insertGrilleAppRuleMapCmd.ExecuteNonQuery();
                                }
                            }
                        }
                        else
                        {
                            // Every other level, such as WindowQuestions, goes to the general
                            // answer mapping together with question, group and order.
                            foreach (FullAnswer mappedAnswer in mappedQuestion.Answers)
                            {
                                insertRuleAnswerMapCmd.Parameters["@QuestionID"].Value = mappedQuestion.QuestionID;
                                insertRuleAnswerMapCmd.Parameters["@AnswerID"].Value = mappedAnswer.AnswerID;
                                insertRuleAnswerMapCmd.Parameters["@GroupID"].Value = mappedQuestion.GroupID;
                                insertRuleAnswerMapCmd.Parameters["@QuestionOrder"].Value = mappedQuestion.QuestionOrder;

                                insertRuleAnswerMapCmd.ExecuteNonQuery();
                            }
                        }
                    }

                    // Update Window Set or Template to Rule Map
                    if (rule.MappedWindowSets.Count > 0)
                    {
                        // Window sets take precedence. When a rule has any window sets, its
                        // templates are not written here at all. A rule with neither writes no
                        // window-set or template mapping.
                        foreach (WindowSet windowSetMapForRule in rule.MappedWindowSets)
                        {
                            insertWindowSetRuleMapCmd.Parameters["@WindowsetID"].Value = windowSetMapForRule.WindowSetID;
                            insertWindowSetRuleMapCmd.ExecuteNonQuery();
                        }
                    }
                    else if (rule.MappedTemplates.Count > 0)
                    {
                        foreach (Template templateMapForRule in rule.MappedTemplates)
                        {
                            // Template rows are keyed by both Type (sent as a TinyInt) and ID, so
                            // one template ID under two types gives two rows.
                            insertTemplateRuleMapCmd.Parameters["@TemplateType"].Value = templateMapForRule.Type;
                            insertTemplateRuleMapCmd.Parameters["@TemplateID"].Value = templateMapForRule.ID;
                            insertTemplateRuleMapCmd.ExecuteNonQuery();
                        }
                    }

                    // The rule is reset only after all of its inserts have succeeded, so a rule
                    // whose save threw keeps its dirty status.
                    rule.Dirty = NomenclatureRule.DirtyStatus.None;
                }
            }
        }
        #endregion

        #region Load Barebone Wrapping Questions
        /// <summary>
        /// Builds the wrapping question tree with real group names, because useGenericDefaultGroup
        /// is false.
        /// </summary>
        public FullQuestionGroupList LoadBareboneWrappingQuestions()
        {
            // DISTINCT removes repeated question-answer pairs from the link table. The ORDER BY
            // fixes the order in which groups, questions and answers are first met, and
            // LoadBareboneQuestions keeps that order in its lists. GroupID is selected twice, once
            // from the group and once from the question, and the join makes the two equal.
            string query = "SELECT DISTINCT QG.GroupID, QG.BackendName as QuestionGroupBackendName, QG.GroupName, Q.QuestionID, Q.BackendName as QuestionBackendName, Q.DisplayName as QuestionDisplayName, Q.GroupID, Q.QuestionOrder, A.AnswerID, A.BackendName as AnswerBackendName, A.DisplayName as AnswerDisplayName, QG.GroupOrder, A.AnswerOrder " +
                " FROM WrappingAnswers A " +
                " Inner Join (WrapQuestionsToAnswers QtoA " +
                " Inner Join WrappingQuestions Q " +
                " ON Q.QuestionID = QtoA.QuestionID) " +
                " ON A.AnswerID = QtoA.AnswerID " +
                " INNER JOIN WrappingQuestionGroups QG ON Q.GroupID = QG.GroupID" +
                " ORDER BY QG.GroupOrder, Q.GroupID, Q.QuestionOrder, Q.QuestionID, A.AnswerOrder";
            return LoadBareboneQuestions(query, QuestionLevel.WrappingQuestions, false);
        }
        #endregion

        #region Load Barebone Window Questions
        public FullQuestionGroupList LoadBareboneWindowQuestions()
        {
            // Uses the same column aliases as the wrapping query, so LoadBareboneQuestions reads
            // both the same way. Only the tables and the level passed below differ.
            string query = "SELECT DISTINCT QG.GroupID, QG.BackendName as QuestionGroupBackendName, QG.GroupName, Q.QuestionID, Q.BackendName as QuestionBackendName, Q.DisplayName as QuestionDisplayName, Q.GroupID, Q.QuestionOrder, A.AnswerID, A.BackendName as AnswerBackendName, A.DisplayName as AnswerDisplayName, QG.GroupOrder, A.AnswerOrder " +
                " FROM [Answers] A " +
                " Inner Join (WindowQuestionsToAnswers QtoA " +
                " Inner Join Questions Q " +
                " ON Q.QuestionID = QtoA.QuestionID) " +
                " ON A.AnswerID = QtoA.AnswerID " + 
                " INNER JOIN QuestionGroups QG ON Q.GroupID = QG.GroupID" +
                " ORDER BY QG.GroupOrder, Q.GroupID, Q.QuestionOrder, Q.QuestionID, A.AnswerOrder";
            return LoadBareboneQuestions(query, QuestionLevel.WindowQuestions, false);
        }
        #endregion

        #region Load Barebone Layout Options
        public IEnumerable<FullQuestionGroup> LoadBareboneLayoutQuestions()
        {
            // Layout questions have no group table, so the group columns are constants. Every row
            // carries GroupID '0', empty names and GroupOrder 0, which places all layout questions
            // in a single group. Passing true below gives that group the level's DisplayName in
            // place of the empty strings.
            string query = @"SELECT DISTINCT 
		        '0' as GroupID, 
		        '' as QuestionGroupBackendName, 
		        '' as GroupName, 
		        Q.QuestionID,
		        Q.BackendName as QuestionBackendName, 
		        Q.DisplayName as QuestionDisplayName, 
		        null as GroupID, 
				Q.QuestionOrder, 
		        A.AnswerID,
		        A.BackendName as AnswerBackendName, 
		        A.DisplayName as AnswerDisplayName, 
		        0 as GroupOrder, A.AnswerOrder 
	         FROM LayoutAnswers A 
	            Inner Join (LayoutQuestionsToAnswers QtoA Inner Join LayoutQuestions Q ON Q.QuestionID = QtoA.QuestionID) 
		     ON A.AnswerID = QtoA.AnswerID 
	         ORDER BY GroupOrder, Q.QuestionOrder, Q.QuestionID, A.AnswerOrder
             ";

            return LoadBareboneQuestions(query, QuestionLevel.WindowSetLayoutQuestions, true);
        }
        #endregion

        #region Load Barebone Grille Options
        public IEnumerable<FullQuestionGroup> LoadBareboneGrilleQuestions()
        {
            // Both grille sources are merged into one answer set: app rows are tagged 0 and
            // pattern rows are tagged 1. Each GrilleQuestions row receives the answers whose tag
            // matches its GrilleQuestionType. The ON 1=1 join with the single lowest-GQGOrder
            // group puts every grille question under that one group. UNION also drops rows that
            // are identical in all five columns.
            string query = @"
                 SELECT  
                  QG.GQGID as GroupID, 
                  QG.BackendName as QuestionGroupBackendName, 
                  QG.DisplayName as GroupName, 
                  Q.GQID as QuestionID,
                  Q.BackendName as QuestionBackendName, 
                  Q.DisplayName as QuestionDisplayName, 
                  Q.GQOrder as QuestionOrder, 
                  A.AnswerID,
                  A.AnswerBackendName, 
                  A.AnswerDisplayName, 
                  QG.GQGOrder as GroupOrder,
                  A.AnswerOrder
                 FROM
                  (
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
                  ) A	
                  INNER JOIN GrilleQuestions Q ON Q.GrilleQuestionType = A.GrilleQuestionType
                  INNER JOIN (SELECT TOP 1 * FROM GrilleQuestionGroup ORDER BY GQGOrder) QG ON 1=1
                 ORDER BY QG.GQGOrder, Q.GQOrder, A.AnswerOrder
             ";

            // The query yields at most one group, since every row carries the one group picked by
            // TOP 1.
            IEnumerable<FullQuestionGroup> fullQuestions = LoadBareboneQuestions(query, QuestionLevel.GrillesParentGroup, false);

            foreach (FullQuestionGroup fullQuestion in fullQuestions)
            {
                // Overwrites the GroupOrder that LoadBareboneQuestions copied from the query with
                // the value GetGrilleQuestionGroupOrder returns.
                fullQuestion.GroupOrder = GetGrilleQuestionGroupOrder();
            }

            return fullQuestions;
        }
        #endregion

        #region Load Barebone Questions (Private)
        /// <summary>
        /// Generic method to load questions
        /// </summary>
        /// <param name="query">The query to execute to pull back questions/answers</param>
        /// <returns></returns>
        private FullQuestionGroupList LoadBareboneQuestions(string query, QuestionLevel questionLevel, bool useGenericDefaultGroup)
        {
            // Turns the flat rows into a three-level tree. For each row it resolves the group
            // Guid, finds or creates the group, finds or creates the question inside that group,
            // and then appends a new answer. Groups and questions are matched by Guid through
            // FindByID, so their rows need not be adjacent, and list order follows first
            // appearance in the result set.
            FullQuestionGroupList fullQuestions = new FullQuestionGroupList();
            
            using (SqlConnection sqlConn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlConn.Open();

                SqlCommand sqlCmd = new SqlCommand(query, sqlConn);

                using (SqlDataReader sqlDR = sqlCmd.ExecuteReader())
                {
                    Guid tempID;
                    int iTempID = 0;
                    while (sqlDR.Read())
                    {

                        FullQuestionGroup fullQuestionGroup = null;
                        // The level's TableGroupIDEntityType decides whether GroupID is read as
                        // Guid text or as an integer. Guid text that cannot be parsed throws a
                        // FormatException. An integer that fails TryParse becomes 0 and is mapped
                        // to the Guid built for 0.
                        if (questionLevel.TableGroupIDEntityType != System.Data.SqlDbType.Int)
                        {
                            tempID = new Guid(sqlDR["GroupID"].ToString());
                        }
                        else
                        {
                            int.TryParse(sqlDR["GroupID"].ToString(), out iTempID);
                            tempID = IntIDToGuid(iTempID, questionLevel);
                        }

                        // Looks the group up among the groups already built by this call, so
                        // groups are not shared between calls.
                        fullQuestionGroup = fullQuestions.FindByID(tempID);
                        // A group seen for the first time is created with its names taken from the
                        // row. With useGenericDefaultGroup set, both names come from the level's
                        // DisplayName instead. A group that was found is reused unchanged in
                        // either case, so only the first row's names count.
                        if (fullQuestionGroup == null && !useGenericDefaultGroup)
                        {
                            fullQuestionGroup = new FullQuestionGroup();
                            fullQuestionGroup.GroupID = tempID;
                            fullQuestionGroup.BackendName = (string)sqlDR["QuestionGroupBackendName"];
                            fullQuestionGroup.GroupName = (string)sqlDR["GroupName"];
                            fullQuestionGroup.Questions = new FullQuestionList();
                            fullQuestionGroup.QuestionLevel = questionLevel;
                            fullQuestions.Add(fullQuestionGroup);
                        }
                        else if (useGenericDefaultGroup && fullQuestionGroup == null)
                        {
                            fullQuestionGroup = new FullQuestionGroup();
                            fullQuestionGroup.GroupID = tempID;
                            fullQuestionGroup.GroupName = questionLevel.DisplayName;
                            fullQuestionGroup.BackendName = fullQuestionGroup.GroupName;
                            fullQuestionGroup.Questions = new FullQuestionList();
                            fullQuestionGroup.QuestionLevel = questionLevel;
                            fullQuestions.Add(fullQuestionGroup);
                        }

                        // GroupOrder is assigned on every row, so the group ends up with the value
                        // from its last row. The cast throws an InvalidCastException if the column
                        // is null or is not an int.
                        fullQuestionGroup.GroupOrder = (Int32)sqlDR["GroupOrder"];

                        Guid tempQuestionID;
                        int iTempQuestionID = 0;
                        // An integer question ID goes through IntIDToGuid with this level's table
                        // prefix, and a TryParse failure gives 0. A Guid ID is cast directly and
                        // throws if the column is null.
                        if (questionLevel.IsQuestionIDInt)
                        {
                            int.TryParse(sqlDR["QuestionID"].ToString(), out iTempQuestionID);
                            tempQuestionID = IntIDToGuid(iTempQuestionID, questionLevel);
                        }
                        else
                        {
                            tempQuestionID = (Guid)sqlDR["QuestionID"];
                        }
                        // Questions are searched only within the current group. The question's
                        // GroupID is set to the resolved group Guid, not to the raw column value.
                        FullQuestion question = fullQuestionGroup.Questions.FindByID(tempQuestionID);
                        if (question == null)
                        {
                            question = new FullQuestion();
                            question.Level = questionLevel;
                            question.Answers = new FullAnswerList();
                            question.QuestionID = tempQuestionID;
                            question.BackendName = (string)sqlDR["QuestionBackendName"];
                            question.DisplayName = (string)sqlDR["QuestionDisplayName"];
                            question.GroupID = fullQuestionGroup.GroupID;
                            question.QuestionOrder = (Int32)sqlDR["QuestionOrder"];
                            fullQuestionGroup.Questions.Add(question);
                        }

                        Guid tempAnswerID;
                        int iTempAnswerID = 0;
                        if (questionLevel.IsAnswerIDInt)
                        {
                            int.TryParse(sqlDR["AnswerID"].ToString(), out iTempAnswerID);
                            tempAnswerID = IntIDToGuid(iTempAnswerID, questionLevel);
                        }
                        else
                        {
                            tempAnswerID = (Guid)sqlDR["AnswerID"];
                        }
                        // Answers are never deduplicated, so a repeated row adds a second copy.
                        // AnswerOrder is not copied, so the row order from the query is the only
                        // ordering kept.
                        FullAnswer answer = new FullAnswer();
                        answer.AnswerID = tempAnswerID;
                        // A null backend name falls back to the display name. The display name
                        // itself is cast without a null check.
                        if (sqlDR["AnswerBackendName"] != DBNull.Value)
                        {
                            answer.BackendName = (string)sqlDR["AnswerBackendName"];
                        }
                        else
                        {
                            answer.BackendName = (string)sqlDR["AnswerDisplayName"];
                        }
                        answer.DisplayName = (string)sqlDR["AnswerDisplayName"];
                        question.Answers.Add(answer);
                    }
                }
            }
            return fullQuestions;
        }
        #endregion

        #region Convert helper class methods
        /// <summary>
        /// Since we cannot change the structure of the unrestructured questions and answers
        /// we are going to have to mock up a guid for answers that only have an integer ID.
        /// This method will do this.
        /// </summary>
        /// <param name="value">The integer ID to create a Guid from</param>
        /// <param name="questionLevel">The question table name of this level will be used</param>
        /// <returns></returns>
        private static Guid IntIDToGuid(int value, QuestionLevel questionLevel)
        {
            // Builds a Guid whose first 12 bytes are the UTF-8 bytes of at most the first 12
            // characters of the level's TableQuestion, cut to 12 bytes. Any unused bytes stay
            // zero, and the last 4 bytes hold the integer. Levels whose table names differ in
            // those bytes therefore give different Guids for the same integer.
            byte[] objBytes = Encoding.UTF8.GetBytes(questionLevel.TableQuestion.Substring(0, Math.Min(12, questionLevel.TableQuestion.Length)));
            byte[] guidBytes = new byte[16];
            Array.Copy(objBytes, guidBytes, Math.Min(12, objBytes.Length));

            // BitConverter uses the machine's byte order. On a little-endian machine, value 5
            // becomes 05 00 00 00 in bytes 12 to 15, and Guid2IntID reads the same bytes with the
            // same converter, so the round trip returns 5.
            byte[] valBytes = BitConverter.GetBytes(value);
            Array.Copy(valBytes, 0, guidBytes, 12, 4);

            // The byte-array constructor and ToByteArray use the same layout, so the integer stays
            // at bytes 12 to 15 for Guid2IntID.
            return new Guid(guidBytes);
        }

        /// <summary>
        /// Extract the ID from our Guid
        /// </summary>
        /// <param name="value"></param>
        /// <returns>ID</returns>
        private static int Guid2IntID(Guid value)
        {
            // Only bytes 12 to 15 are read and the table prefix is ignored. Any Guid decodes to
            // some integer, even one not built by IntIDToGuid.
            byte[] objBytes = value.ToByteArray();
            return BitConverter.ToInt32(new byte[] { objBytes[12], objBytes[13], objBytes[14], objBytes[15] }, 0);
        }
        #endregion

        #region Nomenclature Question/Asanwer Methods

        /// <summary>
        /// Loads one nomenclature version's questions, each with its answers. The version filter
        /// applies to questions, answers and the link table alike, so rows from other versions are
        /// never joined in. Level and GroupID are left unset on these questions, unlike the
        /// barebone loaders.
        /// </summary>
        public FullQuestionList LoadAllNomenclatureQuestions(int versionID)
        {
            FullQuestionList fullQuestions = new FullQuestionList();
          
            using (SqlConnection sqlConn = new SqlConnection(m_sPPlusConnectionString))
            {
                try
                {
                    sqlConn.Open();

                    SqlCommand sqlCmd = new SqlCommand("SELECT Q.VersionID, Q.QuestionID, Q.BackendName as QuestionBackendName, Q.DisplayName as QuestionDisplayName, Q.QuestionOrder, A.AnswerID, A.BackendName as AnswerBackendName, A.DisplayName as AnswerDisplayName, A.AnswerOrder " +
                                                       " FROM [NomenclatureAnswers] A " +
                                                       " Inner Join (NomenclatureQuestionsToAnswers QtoA " +
                                                       " Inner Join NomenclatureQuestions Q " +
                                                       " ON Q.QuestionID = QtoA.QuestionID) " +
                                                       " ON A.AnswerID = QtoA.AnswerID " +
                                                       " WHERE Q.VersionID = @VersionID AND A.VersionID = @VersionID AND QtoA.VersionID = @VersionID" +
                                                       " ORDER BY Q.QuestionOrder, A.AnswerOrder", sqlConn);
                    sqlCmd.Parameters.AddWithValue("@VersionID", versionID);

                    using (SqlDataReader sqlDR = sqlCmd.ExecuteReader())
                    {
                        while (sqlDR.Read())
                        {

                            // Each question is found by its Guid or created the first time it
                            // appears. Every row then appends one answer with its AnswerOrder, and
                            // a null in any name or order column throws an InvalidCastException.
                            FullQuestion question = fullQuestions.FindByID((Guid)sqlDR["QuestionID"]);
                            if (question == null)
                            {
                                question = new FullQuestion();
                                question.Answers = new FullAnswerList();
                                question.QuestionID = (Guid)sqlDR["QuestionID"];
                                question.BackendName = (string)sqlDR["QuestionBackendName"];
                                question.DisplayName = (string)sqlDR["QuestionDisplayName"];
                                question.QuestionOrder = (Int32)sqlDR["QuestionOrder"];
                                fullQuestions.Add(question);
                            }

                            FullAnswer answer = new FullAnswer();
                            answer.AnswerID = (Guid)sqlDR["AnswerID"];
                            answer.BackendName = (string)sqlDR["AnswerBackendName"];
                            answer.DisplayName = (string)sqlDR["AnswerDisplayName"];
                            answer.AnswerOrder = (Int32)sqlDR["AnswerOrder"];
                            question.Answers.Add(answer);
                        }
                    }
                }
                finally
                {
                    sqlConn.Close();
                }
            }
            return fullQuestions;
        }
        #endregion

        #region Nomenclature Version To WindowSet Methods

        /// <summary>
        /// Returns the window-set links for the version in whatever order the server yields, since
        /// the query has no ORDER BY. A null ProductDescription stays a null Name, and an unknown
        /// version gives an empty list.
        /// </summary>
        public NameIDList GetNomenclatureVersionsToWindowSets(int versionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = conn;
                    command.Parameters.AddWithValue("@VersionID", versionID);
                    command.CommandText = "SELECT WindowSetID, ProductDescription FROM NomenclatureVersionsToWindowsets WHERE VersionID = @VersionID";

                    using (SqlDataReader dr = command.ExecuteReader())
                    {
                        NameIDList nomenclatueAssociations = new NameIDList();
                        while (dr.Read())
                        {
                            nomenclatueAssociations.Add(new NameID()
                            {
                                ID = dr.GetInt32(0),
                                Name = dr.IsDBNull(1) ? null : dr.GetString(1)
                            });
                        }

                        return nomenclatueAssociations;
                    }
                }
            }
        }

        /// <summary>
        /// Applies the deletes and then the add-or-update calls for one version on a single reused
        /// command. When both lists are empty, nothing runs and no connection is opened. A null
        /// list throws at the first check.
        /// </summary>
        public void SaveNomenclatureVersionsToWindowSets(int versionID, List<int> delete, NameIDList addOrUpdate)
        {
            // Arg Checking
            if (delete.Count == 0 && addOrUpdate.Count == 0)
            { return; }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = conn;
                    command.Parameters.AddWithValue("@VersionID", versionID);
                    SqlParameter windowSetIDParam = command.Parameters.Add("@WindowSetID", System.Data.SqlDbType.Int);
                    // Each ID removes its link row for this version. An ID with no matching row
                    // changes nothing.
                    if (delete.Count != 0)
                    {
                        command.CommandText = "DELETE FROM NomenclatureVersionsToWindowsets WHERE VersionID = @VersionID AND WindowSetID = @WindowSetID";
                        foreach (int windowSetID in delete)
                        {
                            windowSetIDParam.Value = windowSetID;
                            command.ExecuteNonQuery();
                        }
                    }

                    if (addOrUpdate.Count != 0)
                    {
                        // The same command switches to the stored procedure and keeps @VersionID
                        // and @WindowSetID, so the procedure receives all three parameters.
                        // Because deletes run first, an ID that appears in both lists ends up
                        // added back.
                        SqlParameter prodDescParam = command.Parameters.Add("@ProductDescription", System.Data.SqlDbType.VarChar);
                        command.CommandText = "AddEditNomenclatureVersionToWindowSet";
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        foreach (NameID item in addOrUpdate)
                        {
                            windowSetIDParam.Value = item.ID;
                            // Null and empty names are both sent as database NULL, so they cannot
                            // be told apart after saving.
                            if (string.IsNullOrEmpty(item.Name))
                            { prodDescParam.Value = DBNull.Value; }
                            else
                            { prodDescParam.Value = item.Name; }
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
        }
        #endregion

        #region Import Nomenclature
        /// <summary>
        /// Lists the brands that do not define nomenclature themselves but whose own database has
        /// records for the given backend name. Each such brand is checked on its own connection. A
        /// brand counts when HasNomenclatureRecords returns at least one row, whatever that row
        /// contains. The result is null when no brand qualifies. Otherwise its first entry is the
        /// placeholder pair (" ", -1), followed by one display-name and ID pair per matching brand
        /// in list order.
        /// </summary>
        public List<KeyValuePair<string, int>> GetBrandsForNomenclature(string nomenclatureBackendName, BrandList brands)
        {

            List<KeyValuePair<string, int>> retList = null;

            foreach (Brand b in brands)
            {
                if (b.DefinesNomenclature == false)
                {

                    using (SqlConnection brandConn = new SqlConnection(b.SqlConnectionString))
                    {
                        brandConn.Open();

                        using (SqlCommand sqlCmd = new SqlCommand("HasNomenclatureRecords", brandConn))
                        {
                            sqlCmd.CommandType = System.Data.CommandType.StoredProcedure;
                            sqlCmd.Parameters.AddWithValue("@BackendName", nomenclatureBackendName);

                            using (SqlDataReader sqlDR = sqlCmd.ExecuteReader())
                            {
                                if (sqlDR.Read())
                                {
                                    if (retList == null)
                                    {
                                        retList = new List<KeyValuePair<string, int>>();
                                        retList.Add(new KeyValuePair<string, int>(" ", -1));
                                    }
                                    retList.Add(new KeyValuePair<string, int>(b.DisplayName, b.BrandID));
                                }
                            }
                        }

                    }
                }
            }

            return retList;
        }
        #endregion

        #region Tool Question/Answer Dependencies
        /// <summary>
        /// Collects the questions and answers linked to the window of the template whose ID is
        /// seriesID and whose Type is 1. Null names become empty strings through ToString.
        /// </summary>
        public FullQuestionList GetQuestionsAndAnswersForSeries(int seriesID)
        {
            FullQuestionList fullQuestions = new FullQuestionList();
          
            using (SqlConnection sqlConn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlConn.Open();

                using (SqlCommand sqlCmd = new SqlCommand("SELECT Q.QuestionID, Q.BackendName as QuestionBackend, Q.DisplayName as QuestionDisplay, \r\n                                   A.AnswerID, A.BackendName as AnswerBackend, A.DisplayName as AnswerDisplay\r\n                                FROM Windows W\r\n                                INNER JOIN Templates T ON T.WID = W.WindowID AND T.Type = 1\r\n                                INNER JOIN WindowsToQuestions WTQ ON WTQ.WindowID = W.WindowID\r\n                                INNER JOIN WindowQuestionsToAnswers WQTA ON WTQ.QuestionID = WQTA.QuestionID AND WQTA.WindowID = W.WindowID\r\n                                INNER JOIN Questions Q ON WTQ.QuestionID = Q.QuestionID\r\n                                INNER JOIN Answers A ON A.AnswerID = WQTA.AnswerID\r\n                                INNER JOIN QuestionGroups QG ON Q.GroupID = QG.GroupID\r\n                                WHERE T.ID = @SeriesID\r\n                                ORDER BY QG.GroupOrder, Q.QuestionOrder, Q.QuestionID, A.AnswerOrder, A.AnswerID", sqlConn))
                {

                    sqlCmd.Parameters.AddWithValue("@SeriesID", seriesID);

                    using (SqlDataReader sqlDR = sqlCmd.ExecuteReader())
                    {

                        // A row's QuestionID is compared only with the previous row's question.
                        // This works because the ORDER BY keeps all rows of one question together.
                        // An ordering that split them would create duplicate question objects.
                        FullQuestion question = null;
                        while (sqlDR.Read())
                        {
                            Guid questionID = (Guid)sqlDR["QuestionID"];
                            if (question == null || questionID != question.QuestionID)
                            {
                                question = new FullQuestion();
                                question.BackendName = sqlDR["QuestionBackend"].ToString();
                                question.DisplayName = sqlDR["QuestionDisplay"].ToString();
                                question.QuestionID = questionID;
                                question.Answers = new FullAnswerList();
                                fullQuestions.Add(question);
                            }

                            FullAnswer answer = new FullAnswer();
                            answer.BackendName = sqlDR["AnswerBackend"].ToString();
                            answer.DisplayName = sqlDR["AnswerDisplay"].ToString();
                            answer.AnswerID = (Guid)sqlDR["AnswerID"];
                            question.Answers.Add(answer);
                        }
                    }
                }
            }
            return fullQuestions;
        }

        #endregion

        /// <summary>
        /// Runs CopyNomenclatureTreeNodesToNewVersion for versionID. All the copying happens inside
        /// the procedure, and nothing is returned.
        /// </summary>
        public void CopyNomenclatureTreeNodesToNewVersion(int versionID)
        {
            using (SqlConnection sqlConn = new SqlConnection(m_sPPlusConnectionString))
            {
                sqlConn.Open();

                using (SqlCommand sqlCmd = new SqlCommand("CopyNomenclatureTreeNodesToNewVersion", sqlConn))
                {
                    sqlCmd.CommandType = System.Data.CommandType.StoredProcedure;
                    sqlCmd.Parameters.AddWithValue("@VersionID", versionID);
                    sqlCmd.ExecuteNonQuery();
                }
            }

        }

        public DiscountList GetAllDiscounts()
        {
            DiscountList returnList = new DiscountList();

            // With no BrabeRen connection string the list is returned empty and no database is
            // opened.
            if(m_sBrabeRenConnectionString != null && m_sBrabeRenConnectionString.Length > 0) 
            {
                // Load all discounts from the BrabeRen database
                SqlConnection cpDataConnection = new SqlConnection(m_sBrabeRenConnectionString);
                cpDataConnection.Open();
                SqlDataReader discountDataReader = null;
                try
                {
                    // The reader is assigned inside the try so that the finally block can close it
                    // once it exists. Rows arrive sorted by DiscountName. DiscountName is read
                    // without a null check, while a null Description becomes an empty string.
                    discountDataReader = (new SqlCommand("select DiscountID, DiscountName, Description from Discounts order by DiscountName", cpDataConnection)).ExecuteReader();

                    while (discountDataReader.Read())
                    {
                        Discount loadedDiscount = new Discount();
                        loadedDiscount.DiscountID = discountDataReader.GetGuid(0);
                        loadedDiscount.DiscountName = discountDataReader.GetString(1);
                        if (discountDataReader.IsDBNull(2))
                        {
                            loadedDiscount.Description = string.Empty;
                        }
                        else
                        {
                            loadedDiscount.Description = discountDataReader.GetString(2);
                        }

                        returnList.Add(loadedDiscount);
                    }

                }
                finally
                {
                    if (discountDataReader != null)
                    {
                        discountDataReader.Close();
                    }
                    cpDataConnection.Close();
                }
            }
            
            return returnList;
        }
    }
}
