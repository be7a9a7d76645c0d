/*
 * Loads the questions of a grille pattern and their answers from the database, including those
 * linked to the pattern's ancestor patterns, and builds a QuestionList from them.
 * GetGrillePatternQuestions first asks GetParentGrillePatternIDs for the chain of parent pattern
 * IDs. It then runs one query for questions and one for answers over that chain plus the pattern
 * itself. The same ID list is reused for both queries, so the chain is walked only once. Optional
 * product-group filtering is applied to each question and answer through the caller's
 * ProductGroupKey, which is overwritten with SetData before every lookup.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using TormeVex.ProductGroups;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using ZALDETIA.Translator.Types;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Returns every question linked to pattern GPI or any of its ancestors, each with its
        /// deduplicated answers. The caller's oProductGroupKey is mutated and left holding the key
        /// of the last lookup made. WID of -1 or less skips the DefinesStandard pass. An empty
        /// question result returns the empty list without running the answer query.
        /// </summary>
        internal static QuestionList GetGrillePatternQuestions(int GPI, int WID, int WSID, bool bUseProductGroups, ProductGroupKey oProductGroupKey,
            IDbConnection Connection, IInternalDataAccess DataAccess)
        {
            QuestionList qList = new QuestionList();

            // DISTINCT applies to the whole selected row, and only GrillePatternQuestion columns
            // are selected. A question linked through several patterns in the chain therefore
            // collapses to one row when its columns match.
            string sql = "SELECT Distinct(GrillePatternQuestion.QuestionID) as TempID,GrillePatternQuestion.*";

            sql += " FROM ";
            // SQLite gets plain chained joins and never the NOLOCK hint. Other providers get a
            // parenthesised nested join, with WITH (NOLOCK) added to each table only in
            // RemoteMode.
            if (DataAccess.LocalDataProviderType.HasValue && DataAccess.LocalDataProviderType.Value == DataProviderType.SQLite)
            {
                sql += "GrillePattern INNER JOIN GrillePatternToQuestion ON GrillePattern.GPI = GrillePatternToQuestion.GPI INNER JOIN GrillePatternQuestion ON GrillePatternQuestion.QuestionID = GrillePatternToQuestion.QuestionID";
            }
            else
            {
                sql += "GrillePattern ";
                if (DataAccess.RemoteMode)
                    sql += "WITH (NOLOCK) ";
                sql += "INNER JOIN (GrillePatternQuestion ";
                if (DataAccess.RemoteMode)
                    sql += "WITH (NOLOCK) ";
                sql += "INNER JOIN GrillePatternToQuestion ";
                if (DataAccess.RemoteMode)
                    sql += "WITH (NOLOCK) ";
                sql += "ON GrillePatternQuestion.QuestionID = GrillePatternToQuestion.QuestionID) ON GrillePattern.GPI = GrillePatternToQuestion.GPI ";
            }

            List<int> IDs;
            using (IDbCommand cm = Connection.CreateCommand())
            {
                IDbDataParameter p;
                cm.CommandType = CommandType.Text;
                System.Text.StringBuilder GPIString = new System.Text.StringBuilder();

                // Returns null below schema Release63 and otherwise the ancestor IDs, nearest
                // parent first, never including GPI itself. The list is kept for the answer query
                // so the parent chain is not walked twice.
                IDs = GetParentGrillePatternIDs(GPI, Connection, DataAccess.RemoteMode, DataAccess.CurrentSchemaVersion);
                if (IDs != null)
                {
                    // Each ancestor gets its own typed parameter @GPI0, @GPI1 and so on, so the IN
                    // list is made only of parameter names, never of literal values.
                    for (int idx1 = 0; idx1 <= IDs.Count - 1; idx1++)
                    {
                        p = cm.CreateParameter();
                        p.ParameterName = "@GPI" + idx1.ToString();
                        p.DbType = DbType.Int32;
                        p.Value = IDs[idx1];
                        cm.Parameters.Add(p);
                        GPIString.Append(string.Format("{0}{1}", GPIString.Length > 0 ? "," : "", p.ParameterName));
                    }
                }
                //the last one should be from the current WS-GP
                p = cm.CreateParameter();
                p.ParameterName = "@GPI";
                p.DbType = DbType.Int32;
                p.Value = GPI;
                cm.Parameters.Add(p);
                GPIString.Append(string.Format("{0}{1}", GPIString.Length > 0 ? "," : "", p.ParameterName));

                // The order of the IN list does not affect the result order; rows come back sorted
                // by the question order column only.
                sql += " WHERE GrillePatternToQuestion.GPI IN (" + GPIString.ToString() + ") ORDER BY questionorder";

                cm.CommandText = sql;

                // Each flag is true only when filtering is requested and that filter type is in
                // use. The first flag is for the per-pattern question link and the second for the
                // question on its own. For example, if only QuestionObjectFilter is in use, the
                // pattern-level lookup is skipped and the question-level one still runs.
                bool bqUseProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WSGP_QuestionObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
                bool bqaUseProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.QuestionObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
                FilteringTypes eQFT;

                using (IDataReader dr = cm.ExecuteReader())
                {
                    // Stays -1 when the result set has no InfoLinkIconURL column. In that case all
                    // info-link and tooltip columns are left unread below.
                    int iOrder = -1;
                    for (int i = 0; i < dr.FieldCount; i++)
                    {
                        if (dr.GetName(i) == "InfoLinkIconURL")
                        {
                            iOrder = i;
                        }
                    }
                    while (dr.Read())
                    {
                        var q = new Question();

                        // QuestionID is parsed from its string form, so the column must hold text
                        // that Guid can parse.
                        q.QuestionID = new Guid(dr["QuestionID"].ToString());
                        q.QuestionType = (QuestionTypes)Convert.ToInt32(dr["QuestionType"]);
                        q.UOMConversion = Convert.ToBoolean(Convert.ToInt32(dr["uomConversion"]));
                        //retrieve object filering stuff
                        q.DisplayName = Translate(dr["DisplayName"].ToString(), TranslationTables.WS_Question, q.QuestionID.ToString(), "DisplayName", DataAccess.EnableTranslator, DataAccess.Translator);


                        //first assume we're using all
                        eQFT = FilteringTypes.FilterAll;
                        q.ActiveProductGroup = null;
                        if (bqUseProductGroups)
                        {
                            // Pattern-specific filtering comes first, keyed by window set, window,
                            // pattern and question.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.WSGP_Question, WSID, WID, GPI, q.QuestionID);
                            eQFT = GetObjectFilterType(DataAccess, oProductGroupKey, q);
                        }
                        // The question-wide filter is consulted only when the pattern-level lookup
                        // was skipped or still returned FilterAll. A specific result from the
                        // first lookup is never overridden.
                        if (bqaUseProductGroups && eQFT == FilteringTypes.FilterAll)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.Question, q.QuestionID);
                            eQFT = GetObjectFilterType(DataAccess, oProductGroupKey, q);
                        }
                        q.FilterType = eQFT;

                        // DefaultVisible keeps the database value even when RemoteMode later hides
                        // the question.
                        var v = Convert.ToBoolean(Convert.ToInt32(dr["Visible"]));
                        q.Visible = v;
                        q.DefaultVisible = v;
                        q.BackendName = (string)dr["BackendName"];
                        // Compared with the literal 3 rather than a named release. A null column
                        // leaves the property at its default.
                        if ((int)DataAccess.CurrentSchemaVersion >= 3 && dr["IncludeInAttributeDisplay"] != System.DBNull.Value)
                        {
                            q.IncludeInAttributeDisplay = Convert.ToBoolean(Convert.ToInt32(dr["IncludeInAttributeDisplay"]));
                        }

                        // The consistency columns are read only from Release33 onwards. Each is
                        // applied only when non-null.
                        if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release33)
                        {
                            if (dr["ConsistencyCheck"] != System.DBNull.Value)
                                q.CheckConsistency = Convert.ToBoolean(Convert.ToInt32(dr["ConsistencyCheck"]));

                            if (dr["ConsistencyCheckLockedForExternal"] != System.DBNull.Value)
                                q.InconsistencyCheckLocked = Convert.ToBoolean(Convert.ToInt32(dr["ConsistencyCheckLockedForExternal"]));
                        }

                        if (dr["QuestionOrder"] != System.DBNull.Value)
                            q.QuestionOrder = Convert.ToInt32(dr["QuestionOrder"]);

                        // Any failure here is swallowed, including a missing column or a
                        // non-numeric value, and ExcludeFromHash keeps its default. The same
                        // applies to UnansweredStopType below.
                        try
                        {
                            if (dr["ExcludeFromHash"] != System.DBNull.Value)
                                q.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(dr["ExcludeFromHash"]));
                        }
                        catch
                        { }
                        try
                        {
                            if (dr["UnansweredStopType"] != System.DBNull.Value)
                                q.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(dr["UnansweredStopType"]);
                        }
                        catch
                        { }

                        if (iOrder >= 0)
                        {
                            // From Release98 the link texts go through Translate. Before that they
                            // are copied as stored.
                            if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release98)
                            {
                                if (dr["InfoLinkIconURL"] != System.DBNull.Value)
                                    q.InfoLinkIconURL = Translate((string)dr["InfoLinkIconURL"], TranslationTables.WS_Question, q.QuestionID.ToString(), "InfoLinkIconURL", DataAccess.EnableTranslator, DataAccess.Translator);
                                if (dr["InfoLinkURL"] != System.DBNull.Value)
                                    q.InfoLinkURL = Translate((string)dr["InfoLinkURL"], TranslationTables.WS_Question, q.QuestionID.ToString(), "InfoLinkURL", DataAccess.EnableTranslator, DataAccess.Translator);
                            }
                            else
                            {
                                if (dr["InfoLinkIconURL"] != System.DBNull.Value)
                                    q.InfoLinkIconURL = (string)dr["InfoLinkIconURL"];
                                if (dr["InfoLinkURL"] != System.DBNull.Value)
                                    q.InfoLinkURL = (string)dr["InfoLinkURL"];
                            }
                            // The tooltip column feeds MarketingText. From Release94 the current
                            // MarketingText value is also passed through Translate under the field
                            // name InfoLinkToolTipMessage.
                            if (dr["InfoLinkToolTipMessage"] != System.DBNull.Value)
                                q.MarketingText = (string)dr["InfoLinkToolTipMessage"];

                            if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release94)
                            {
                                q.MarketingText = Translate(q.MarketingText, TranslationTables.WS_Question, q.QuestionID.ToString(), "InfoLinkToolTipMessage", DataAccess.EnableTranslator, DataAccess.Translator);
                            }
                        }

                        // In RemoteMode every question is hidden after loading, whatever its
                        // Visible column says.
                        if (DataAccess.RemoteMode)
                        {
                            q.Visible = false;
                        }
                        qList.Add(q);
                    }
                }
            }

            // Standard flags and answers are loaded only when at least one question was found.
            if (qList.Count != 0)
            {
                //handle the "defines standard flag" for this WindowID, GPI
                if (WID > -1)
                {
                    // Any failure in this block is swallowed, so a missing cross table leaves
                    // every DefinesStandard unset.
                    try
                    {
                        sql = "SELECT QuestionID FROM GrillePatternToQuestionWindow ";
                        if (DataAccess.RemoteMode)
                            sql += "WITH (NOLOCK) ";
                        // Only the current pattern's rows are checked here, not those of its
                        // ancestors.
                        sql += "where WindowID = @WindowID and GPI = @GPI and DefinesStandard = 1";
                        using (IDbCommand cm = Connection.CreateCommand())
                        {
                            cm.CommandText = sql;
                            cm.CommandType = CommandType.Text;
                            DBFactory.AddParameterInt32(cm, "@WindowID", WID);
                            DBFactory.AddParameterInt32(cm, "@GPI", GPI);

                            using (IDataReader dr = cm.ExecuteReader())
                            {
                                while (dr.Read())
                                {
                                    Guid qID = DBFactory.GetGUID(DataAccess.LocalDataProviderType, dr[0]);
                                    // Rows whose question is not in the loaded list are skipped by
                                    // the null check.
                                    Question q = qList[qID];
                                    if (q != null)
                                        q.DefinesStandard = true;
                                }
                            }
                        }
                    }
                    catch
                    {
                        //ignore error couldn't find the question/window cross table
                    }
                }

                // Parameters belong to a command, so the same @GPI list is rebuilt for this new
                // command from the IDs fetched earlier.
                using (IDbCommand cm = Connection.CreateCommand())
                {
                    IDbDataParameter pm;
                    cm.CommandType = CommandType.Text;
                    System.Text.StringBuilder GPIString = new System.Text.StringBuilder();

                    if (IDs != null)
                    {
                        for (int idx2 = 0; idx2 <= IDs.Count - 1; idx2++)
                        {
                            pm = cm.CreateParameter();
                            pm.ParameterName = "@GPI" + idx2.ToString();
                            pm.DbType = DbType.Int32;
                            pm.Value = IDs[idx2];
                            cm.Parameters.Add(pm);
                            GPIString.Append(string.Format("{0}{1}", GPIString.Length > 0 ? "," : "", pm.ParameterName));
                        }
                    }
                    //the last one should be from the current WS-GP
                    pm = cm.CreateParameter();
                    pm.ParameterName = "@GPI";
                    pm.DbType = DbType.Int32;
                    pm.Value = GPI;
                    cm.Parameters.Add(pm);
                    GPIString.Append(string.Format("{0}{1}", GPIString.Length > 0 ? "," : "", pm.ParameterName));


                    // The HoverText column and the hover-data join are both added only from
                    // Release88. This matches the HoverText read further down, which uses the same
                    // version check.
                    sql = "SELECT GrillePatternQuestionToAnswer.QuestionID, GrillePatternAnswer.* ";

                    if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release88)
                        sql += ",GPAH.Text AS HoverText ";

                    sql += " FROM ( GrillePatternQuestionToAnswer ";
                    if (DataAccess.RemoteMode)
                        sql += "WITH (NOLOCK) ";
                    sql += "INNER JOIN GrillePatternAnswer ";
                    if (DataAccess.RemoteMode)
                        sql += "WITH (NOLOCK) ";
                    sql += "ON GrillePatternQuestionToAnswer.AnswerID = GrillePatternAnswer.AnswerID ) ";

                    if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release88)
                    {
                        sql += " LEFT OUTER JOIN GrillePatternAnswerHoverData GPAH ";
                        if (DataAccess.RemoteMode)
                            sql += " WITH (NOLOCK) ";
                        sql += " ON GrillePatternAnswer.AnswerID=GPAH.AnswerID ";
                    }

                    sql += " WHERE GrillePatternQuestionToAnswer.GPI IN (" + GPIString.ToString() + ")";
                    // Sorting by QuestionID groups all answers of a question into one run. Within
                    // that run they are ordered by AnswerOrder, which the single-pass grouping
                    // below relies on.
                    sql += " ORDER BY GrillePatternQuestionToAnswer.QuestionID, GrillePatternAnswer.AnswerOrder";

                    cm.CommandText = sql;

                    bool baUseProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WSGP_QuestionAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
                    bool baqaUseProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.AnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);

                    // Keyed by AnswerID and cleared at each new question, so it detects an answer
                    // linked to the same question through more than one pattern in the chain.
                    var ansGuids = new Dictionary<Guid, bool>(); // notes lookup so we can skip duplicate answers for this question

                    // notes - to handle different results of this query in a forward-only fashion, take advantage of the fact that the result set is ordered by QuestionID
                    // then, we add each answer to the current question object, and skip the lookup for each answer
                    // lookup next question first. Clear answer note lookup out. subsequent question answers will be added to the new question
                    var currentQuestion = (Question)null;

                    using (IDataReader dr = cm.ExecuteReader())
                    {
                        // Either index stays -1 when its column is absent. Absent columns are then
                        // never read by name.
                        int iInfoLinkIconIndex = -1;
                        int iInfoLinkIndex = -1;
                        for (int i = 0; i < dr.FieldCount; i++)
                        {
                            switch (dr.GetName(i))
                            {
                                case "InfoLinkIconURL":
                                    iInfoLinkIconIndex = i;
                                    break;
                                case "InfoLinkURL":
                                    iInfoLinkIndex = i;
                                    break;
                            }
                        }
                        while (dr.Read())
                        {
                            var questionId = DBFactory.GetGUID(DataAccess.LocalDataProviderType, dr["QuestionID"]);

                            // The list lookup happens only when the QuestionID changes. When the
                            // lookup returns null, currentQuestion stays null, so every following
                            // row of that unknown question repeats the lookup and is skipped.
                            if (currentQuestion == null || currentQuestion.QuestionID != questionId)
                            {
                                ansGuids.Clear();

                                currentQuestion = qList[questionId];

                                if (currentQuestion == null)
                                {
                                    // unable to find the question the answer(s) are referring to - keep going until the answers are exhausted
                                    continue;
                                }
                            }

                            var answer = new Answer();
                            // AnswerID, like QuestionID, is parsed from its string form.
                            answer.ID = new Guid(dr["AnswerID"].ToString());
                            answer.DisplayName = Translate(dr["DisplayName"].ToString(), TranslationTables.WS_Answer, answer.ID.ToString(), "DisplayName", DataAccess.EnableTranslator, DataAccess.Translator);
                            if (dr["HelpImage"] != System.DBNull.Value)
                            {
                                answer.HelpImage = dr["HelpImage"].ToString().Trim();
                                // HasHelp is set once any answer has a non-empty HelpImage, and
                                // later answers do not clear it.
                                if (!string.IsNullOrEmpty(answer.HelpImage)) currentQuestion.HasHelp = true;
                            }
                            if (dr["HelpDescription"] != System.DBNull.Value)
                            {
                                answer.HelpDescription = Translate(dr["HelpDescription"].ToString(), TranslationTables.WS_Answer, answer.ID.ToString(), "HelpDescription", DataAccess.EnableTranslator, DataAccess.Translator).Trim();
                            }
                            // When BackendName is null it falls back to the raw DisplayName
                            // column, not the translated display name.
                            if (dr["BackendName"] != System.DBNull.Value)
                                answer.BackendName = (string)dr["BackendName"];
                            else
                                answer.BackendName = (string)dr["DisplayName"];
                            // Failures here are swallowed, so a missing or non-string
                            // CustomReportValue column leaves the value unset.
                            try
                            {
                                if (dr["CustomReportValue"] != System.DBNull.Value)
                                    answer.CustomReportValue = (string)dr["CustomReportValue"];
                            }
                            catch
                            { }
                            // AnswerOrder is read without a null check, so a null value would
                            // throw out of this method.
                            answer.Order = Convert.ToInt32(dr["AnswerOrder"]);
                            // FloatValue is read as a double and then narrowed to float.
                            if (dr["FloatValue"] != System.DBNull.Value)
                                answer.FloatValue = (float)Convert.ToDouble(dr["FloatValue"]);
                            // s is null when the column is null. The translated result is assigned
                            // only when it is not null.
                            var s = dr["StringValue"] != System.DBNull.Value ? dr["StringValue"].ToString() : null;
                            s = Translate(s, TranslationTables.WS_Answer, answer.ID.ToString(), "StringValue", DataAccess.EnableTranslator, DataAccess.Translator);
                            if (s != null)
                                answer.StringValue = s;

                            if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release88)
                            {
                                if (dr["HoverText"] != System.DBNull.Value)
                                    answer.HoverText = Translate(dr["HoverText"].ToString(), TranslationTables.WS_AnswerHoverText, answer.ID.ToString(), "Text", DataAccess.EnableTranslator, DataAccess.Translator);
                            }

                            // InfoLinkURL is read only when the column exists and holds a value.
                            // From Release98 it goes through Translate, and before that it is
                            // copied as stored.
                            if (iInfoLinkIndex >= 0 && dr["InfoLinkURL"] != System.DBNull.Value)
                            {
                                if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release98)
                                {
                                    answer.InfoLinkURL = Translate(dr["InfoLinkURL"].ToString(), TranslationTables.WS_Answer, answer.ID.ToString(), "InfoLinkURL", DataAccess.EnableTranslator, DataAccess.Translator);
                                }
                                else
                                {
                                    answer.InfoLinkURL = dr["InfoLinkURL"].ToString();
                                }
                            }
                            // The presence of the icon column gates both the icon and the tooltip.
                            // The tooltip column is read by name whenever the icon column exists.
                            if (iInfoLinkIconIndex >= 0)
                            {
                                if ((int)DataAccess.CurrentSchemaVersion >= (int)DBSchemaVersions.Release98)
                                {
                                    if (dr["InfoLinkIconURL"] != System.DBNull.Value)
                                        answer.InfoLinkIconURL = Translate(dr["InfoLinkIconURL"].ToString(), TranslationTables.WS_Answer, answer.ID.ToString(), "InfoLinkIconURL", DataAccess.EnableTranslator, DataAccess.Translator);
                                    if (dr["InfoLinkToolTipMessage"] != System.DBNull.Value)
                                        answer.InfoLinkToolTipMessage = Translate(dr["InfoLinkToolTipMessage"].ToString(), TranslationTables.WS_Answer, answer.ID.ToString(), "InfoLinkToolTipMessage", DataAccess.EnableTranslator, DataAccess.Translator);

                                }
                                else
                                {
                                    if (dr["InfoLinkIconURL"] != System.DBNull.Value)
                                        answer.InfoLinkIconURL = dr["InfoLinkIconURL"].ToString();
                                    if (dr["InfoLinkToolTipMessage"] != System.DBNull.Value)
                                        answer.InfoLinkToolTipMessage = dr["InfoLinkToolTipMessage"].ToString();
                                }
                            }

                            //first assume we're using all
                            var eQFt = FilteringTypes.FilterAll;
                            answer.ActiveProductGroup = null;
                            // Same two-step rule as for questions: the pattern-specific answer
                            // link is tried first, keyed by window set, window, pattern, question
                            // and answer.
                            if (baUseProductGroups)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.WSGP_QuestionAnswer, WSID, WID, GPI, currentQuestion.QuestionID, answer.ID);
                                eQFt = GetObjectFilterType(DataAccess, oProductGroupKey, answer);

                            }
                            // The answer-wide filter is tried only when the first step was skipped
                            // or gave FilterAll.
                            if (baqaUseProductGroups && eQFt == FilteringTypes.FilterAll)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.Answer, answer.ID);
                                eQFt = GetObjectFilterType(DataAccess, oProductGroupKey, answer);
                            }
                            answer.FilterType = eQFt;
                            bool v = Convert.ToBoolean(Convert.ToInt32(dr["Visible"]));
                            answer.Visible = v;
                            answer.DefaultVisible = v;

                            // The first row for an AnswerID wins, which is the one with the lowest
                            // AnswerOrder. Later duplicates are still fully built and translated,
                            // then dropped here.
                            if (!ansGuids.ContainsKey(answer.ID))
                            {
                                currentQuestion.Answers.Add(answer);
                                ansGuids[answer.ID] = true;
                            }
                        }
                    }
                }
            }

            return qList;
        }
        /// <summary>
        /// Returns the ancestor IDs as a comma-separated string of literal numbers, nearest parent
        /// first. For example, parents 4 then 2 give "4,2". The result is empty below Release63 or
        /// when the pattern has no parent.
        /// </summary>
        static internal string GetParentGrillePatternIDString(int GPI, IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion)
        {
            if ((int)SchemaVersion >= (int)DBSchemaVersions.Release63)
            {
                var IDs = GetParentGrillePatternIDs(GPI, Connection, RemoteMode, SchemaVersion);
                // The capacity of 10 is only an initial size; longer chains simply grow the
                // builder.
                System.Text.StringBuilder GPIString = new System.Text.StringBuilder(10);
                if (IDs != null)
                {
                    foreach (var id in IDs)
                    {
                        if (GPIString.Length > 0)
                        {
                            GPIString.Append(",");
                        }
                        GPIString.Append(id.ToString());
                    }
                }
                return GPIString.ToString();
            }
            return "";
        }

        /// <summary>
        /// Walks up the ParentGrillePatternID links from GPI with one query per level, returning
        /// the ancestors nearest first and never GPI itself. For example, 7→4→2→NULL gives [4,2],
        /// and a loop 7→4→7 stops at [4]. Below Release63 it returns null. A pattern with no
        /// parent, or one that is not found, gives an empty list.
        /// </summary>
        static internal List<int> GetParentGrillePatternIDs(int GPI, IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion)
        {
            if ((int)SchemaVersion < (int)DBSchemaVersions.Release63)
            {
                return null;
            }
            string sSQL = "";
            string sWith = "";
            int nNextGPI;
            IDbDataParameter parm;
            var IDs = new List<int>();

            if (RemoteMode)
                sWith = "WITH (NOLOCK)";

            sSQL = string.Format("SELECT ParentGrillePatternID FROM GrillePattern {0} WHERE gpi=@GPI", sWith);

            // One command is reused for every level. It is disposed in the finally block even when
            // a query throws.
            IDbCommand cmd = Connection.CreateCommand();
            try
            {
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sSQL;
                nNextGPI = GPI;
                do
                {
                    parm = cmd.CreateParameter();
                    parm.ParameterName = "@GPI";
                    parm.DbType = DbType.Int32;
                    parm.Value = nNextGPI;
                    // The parameter collection is cleared before adding the new parameter, so each
                    // level runs with exactly one @GPI value.
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add(parm);
                    using (var dr = cmd.ExecuteReader())
                    {
                        // Reset before reading, so a query that returns no row also ends the walk.
                        nNextGPI = -1;
                        while (dr.Read())
                        {
                            if (dr["ParentGrillePatternID"] != DBNull.Value)
                            {
                                nNextGPI = Convert.ToInt32(dr["ParentGrillePatternID"]);
                                // A link back to the start pattern or to an ID already collected
                                // would otherwise loop forever. The walk stops there without
                                // adding that ID.
                                if (nNextGPI == GPI || IDs.Contains(nNextGPI))
                                {
                                    nNextGPI = -1;
                                    break;
                                }
                                IDs.Add(nNextGPI);
                            }
                            else
                            {
                                // A null parent marks the top of the chain.
                                nNextGPI = -1;
                                break;
                            }
                        }
                    }
                } while (nNextGPI >= 0);
            }
            finally
            {
                if (cmd != null)
                    cmd.Dispose();
            }

            // The loop ends as soon as the next ID is negative.
            return IDs;


        }
    }
}
