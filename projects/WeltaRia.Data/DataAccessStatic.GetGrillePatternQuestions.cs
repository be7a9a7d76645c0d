/*
 * Loads the questions of a grille pattern, including those it inherits from its ancestor patterns,
 * and attaches each question's answers, returning them as a QuestionList. The main method first
 * gets the ancestor chain from GetParentGrillePatternIDs. It then builds a question query whose
 * SQL depends on remote mode, schema version and whether the local provider is SQL CE, and turns
 * each row into a Question with translation and product-group filtering. Next it flags the
 * questions that define the standard for a window. Finally, a second query over the same pattern
 * IDs fills in answers, grouped by question. GetParentGrillePatternIDString formats the same
 * ancestor chain as comma-separated text.
 */
using System;
using System.Collections;
using WeltaRia;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;
using System.Data;
using System.Text;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Grille Pattern Load Methods
        #region Questions, Answers, Help Images etc
        /// <summary>
        /// Gets the grille pattern questions.
        /// </summary>
        /// <param name="GPI">The gpi.</param>
        /// <param name="WID">The wid.</param>
        /// <param name="WSID">The WSID.</param>
        /// <param name="bUseProductGroups">if set to <c>true</c> [use product groups].</param>
        /// <param name="oProductGroupKey">The o product group key.</param>
        /// <param name="Connection">The connection.</param>
        /// <param name="RemoteMode">if set to <c>true</c> [remote mode].</param>
        /// <param name="UsedProductGroupObjectFilterTypes">The used product group object filter types.</param>
        /// <param name="EnableTranslator">if set to <c>true</c> [enable translator].</param>
        /// <param name="Translator">The translator.</param>
        /// <param name="ProductGroupHelper">The product group helper.</param>
        /// <param name="ProductGroups">The product groups.</param>
        /// <param name="ClientID">The client ID.</param>
        /// <param name="BusinessSegmentCode">The business segment code.</param>
        /// <param name="SchemaVersion">The schema version.</param>
        /// <returns></returns>
        internal static QuestionList GetGrillePatternQuestions(int GPI, int WID, int WSID, bool bUseProductGroups, ProductGroupKey oProductGroupKey,
            IDbConnection Connection, bool RemoteMode, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes,
            bool EnableTranslator, Translator Translator, clsProductGroupsHelper ProductGroupHelper, Hashtable ProductGroups, Guid ClientID, string BusinessSegmentCode,
            DBSchemaVersions SchemaVersion, DataProviderType? LocalDataProviderType = null)
        {
            // Collects the comma-separated parameter placeholders for the SQL IN list; it is
            // rebuilt from scratch for the answer query because parameters belong to one command.
            StringBuilder sb;
            IDbDataParameter p;
            string s = "";
            // Filled once inside the first command block and reused for the answer query, so both
            // queries cover exactly the same set of pattern IDs.
            List<int> parentGrillePatternIDs;
            // Returned even when nothing matches, so callers get an empty list rather than null.
            QuestionList qlist = new QuestionList();

            // DISTINCT applies to the whole selected row, so a question linked to several patterns
            // in the IN list comes back once when its columns are identical.
            s = "SELECT Distinct(GrillePatternQuestion.QuestionID) as TempID,GrillePatternQuestion.*";

            // The MatchingLevel column exists only through the BML join added further down under
            // this same condition, so the two checks must stay in step or the query references an
            // unknown alias.
            if (RemoteMode && (int)SchemaVersion >= 24)
            {
                s += ",BML.MatchingLevel";
            }

            s += " FROM ";

            // SQL CE gets flat chained joins with no table hints and no nested parenthesised join.
            if (LocalDataProviderType != null && LocalDataProviderType.Value == DataProviderType.SqlCe)
            {
                s += "GrillePattern " +
                    "INNER JOIN GrillePatternToQuestion ON GrillePattern.GPI = GrillePatternToQuestion.GPI " +
                    "INNER JOIN GrillePatternQuestion ON GrillePatternQuestion.QuestionID = GrillePatternToQuestion.QuestionID";
            }
            else
            {
                s += "GrillePattern ";
                // WITH (NOLOCK) hints are added only in remote mode, so the remote reads take no
                // shared locks on these tables.
                if (RemoteMode)
                    s += "WITH (NOLOCK) ";
                // The parenthesised nested join pairs questions with their links first and then
                // joins that result to GrillePattern on GPI.
                s += "INNER JOIN (GrillePatternQuestion ";
                if (RemoteMode)
                    s += "WITH (NOLOCK) ";
                s += "INNER JOIN GrillePatternToQuestion ";
                if (RemoteMode)
                    s += "WITH (NOLOCK) ";
                s += "ON GrillePatternQuestion.QuestionID = GrillePatternToQuestion.QuestionID) ON GrillePattern.GPI = GrillePatternToQuestion.GPI ";

                // Left outer join so questions without a matching level still come back, with
                // MatchingLevel null.
                if (RemoteMode && (int)SchemaVersion >= 24)
                {
                    s += "LEFT OUTER JOIN dbo.BoneyardMatchingLevels BML WITH (NOLOCK) ON BML.BoneyardMatchingLevelID = GrillePatternQuestion.BoneyardMatchingLevelID";
                }
            }

            using (IDbCommand com = Connection.CreateCommand())
            {
                com.CommandType = CommandType.Text;
                sb = new StringBuilder();
                // Returns null when the schema is older than 63, and an empty list when there are
                // no parents; in both cases only @GPI ends up in the IN list.
                parentGrillePatternIDs = GetParentGrillePatternIDs(GPI, Connection, RemoteMode, SchemaVersion);
                if (parentGrillePatternIDs != null)
                {
                    // Each ancestor gets its own numbered parameter. Example: parents [12, 5] give
                    // @GPI0=12 and @GPI1=5, and after the own ID is appended below the list reads
                    // "@GPI0,@GPI1,@GPI".
                    for (var i = 0; i <= parentGrillePatternIDs.Count - 1; i++)
                    {
                        p = com.CreateParameter();
                        p.ParameterName = "@GPI" + i;
                        p.DbType = DbType.Int32;
                        p.Value = parentGrillePatternIDs[i];
                        com.Parameters.Add(p);
                        // The comma is prepended only once the builder already holds an entry, so
                        // the list never starts with a separator.
                        sb.Append(string.Format("{0}{1}", sb.Length > 0 ? "," : "", p.ParameterName));
                    }
                }

                // The pattern's own ID is always appended last, so the IN list is never empty even
                // without parents.
                p = com.CreateParameter();
                p.ParameterName = "@GPI";
                p.DbType = DbType.Int32;
                p.Value = GPI;
                com.Parameters.Add(p);
                sb.Append(string.Format("{0}{1}", sb.Length > 0 ? "," : "", p.ParameterName));

                s = s + " WHERE GrillePatternToQuestion.GPI IN (" + sb.ToString() + ") ";

                // Rows from inherited patterns are not grouped by pattern; they interleave purely
                // by question order.
                s = s + "ORDER BY questionorder";
                com.CommandText = s;

                // Both flags are false whenever bUseProductGroups is false, and then no
                // product-group lookups are made for any question.
                bool Q_Level_PG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question_Repl_Qs_for_GpiWidWsidClientbColId, UsedProductGroupObjectFilterTypes);
                bool Q_Std_PG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question_Std, UsedProductGroupObjectFilterTypes);

                Question oQ;
                using (IDataReader dr = com.ExecuteReader())
                {
                    // Only checks whether InfoLinkIconURL is in the result set. When it is,
                    // InfoLinkURL and InfoLinkToolTipMessage are also read by name below on the
                    // assumption that they come together.
                    int MarketingTextIndex = -1;
                    for (int i = 0; i < dr.FieldCount; i++)
                    {
                        if (dr.GetName(i) == "InfoLinkIconURL")
                            MarketingTextIndex = i;
                    }

                    while (dr.Read())
                    {
                        oQ = new Question();
                        // Parsing the string form works whether the provider returns a Guid or
                        // text; a value that is not a valid GUID makes the Guid constructor throw.
                        oQ.QuestionID = new Guid(((IDataRecord)dr)["QuestionID"].ToString());
                        oQ.QuestionType = (QuestionTypes)Convert.ToInt32(((IDataRecord)dr)["QuestionType"]);
                        oQ.UOMConversion = System.Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["uomConversion"]));
                        // Each translation is keyed by table, the question ID as text, and the
                        // column name.
                        oQ.DisplayName = Translate(((IDataRecord)dr)["DisplayName"].ToString(), TranslationTables.GrillePatternQuestion, oQ.QuestionID.ToString(), "DisplayName", EnableTranslator, Translator);

                        // The filter starts as NormalDisplay. The window-specific lookup runs
                        // first, and the standard lookup runs only if that one left NormalDisplay,
                        // so a specific result always takes precedence.
                        FilteringTypes oFilteringType = FilteringTypes.NormalDisplay;
                        oQ.ActiveProductGroup = null;
                        if (Q_Level_PG)
                        {
                            // oProductGroupKey is a single caller-supplied object that is reset
                            // with SetData before every lookup; afterwards it holds whatever the
                            // last lookup set.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.Question_Repl_Qs_for_GpiWidWsidClientbColId, WSID, WID, GPI, oQ.QuestionID);
                            oFilteringType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oQ);
                        }

                        if (Q_Std_PG && (oFilteringType == FilteringTypes.NormalDisplay))
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.Question_Std, oQ.QuestionID);
                            oFilteringType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oQ);
                        }

                        oQ.FilterType = oFilteringType;

                        // The column is read as an integer first, so any non-zero value counts as
                        // visible. DefaultVisible keeps the database value even when remote mode
                        // later clears Visible.
                        bool bV = Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["Visible"]));
                        oQ.Visible = bV;
                        oQ.DefaultVisible = bV;
                        // A direct cast, so a DBNull BackendName makes the cast throw and aborts
                        // the whole load.
                        oQ.BackendName = (string)((IDataRecord)dr)["BackendName"];

                        // Schema checks keep older databases from being asked for columns they
                        // lack; reading an absent column by name throws.
                        if ((int)SchemaVersion >= 3)
                        {
                            if (((IDataRecord)dr)["IncludeInAttributeDisplay"] != System.DBNull.Value)
                            {
                                oQ.IncludeInAttributeDisplay = Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["IncludeInAttributeDisplay"]));
                            }
                        }

                        if ((int)SchemaVersion >= 33)
                        {
                            if (((IDataRecord)dr)["ConsistencyCheck"] != System.DBNull.Value)
                            {
                                oQ.CheckConsistency = Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["ConsistencyCheck"]));
                            }
                            if (((IDataRecord)dr)["ConsistencyCheckLockedForExternal"] != System.DBNull.Value)
                            {
                                oQ.InconsistencyCheckLocked = Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["ConsistencyCheckLockedForExternal"]));
                            }
                        }

                        // A null QuestionOrder leaves the property at its default value.
                        if (((IDataRecord)dr)["QuestionOrder"] != System.DBNull.Value)
                        {
                            oQ.QuestionOrder = Convert.ToInt32(((IDataRecord)dr)["QuestionOrder"]);
                        }

                        // Any exception here, including the column being absent from the result,
                        // is swallowed, and ExcludeFromHash keeps its default.
                        try
                        {
                            if (((IDataRecord)dr)["ExcludeFromHash"] != System.DBNull.Value)
                            {
                                oQ.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["ExcludeFromHash"]));
                            }
                        }
                        catch { }

                        // Same pattern as above: a missing or unreadable UnansweredStopType leaves
                        // the default stop type.
                        try
                        {
                            if (((IDataRecord)dr)["UnansweredStopType"] != System.DBNull.Value)
                            {
                                oQ.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(((IDataRecord)dr)["UnansweredStopType"]);
                            }
                        }
                        catch { }

                        // The info-link fields are read only when the column probe above found
                        // InfoLinkIconURL.
                        if (MarketingTextIndex >= 0)
                        {
                            // From schema 98 the link URLs are passed through the translator;
                            // older schemas store the raw database text.
                            if ((int)SchemaVersion >= 98)
                            {
                                if (((IDataRecord)dr)["InfoLinkIconURL"] != System.DBNull.Value)
                                {
                                    oQ.InfoLinkIconURL = Translate((string)((IDataRecord)dr)["InfoLinkIconURL"], TranslationTables.GrillePatternQuestion, oQ.QuestionID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
                                }
                                if (((IDataRecord)dr)["InfoLinkURL"] != System.DBNull.Value)
                                {
                                    oQ.InfoLinkURL = Translate((string)((IDataRecord)dr)["InfoLinkURL"], TranslationTables.GrillePatternQuestion, oQ.QuestionID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
                                }
                            }
                            else
                            {
                                if (((IDataRecord)dr)["InfoLinkIconURL"] != System.DBNull.Value)
                                {
                                    oQ.InfoLinkIconURL = (string)((IDataRecord)dr)["InfoLinkIconURL"];
                                }
                                if (((IDataRecord)dr)["InfoLinkURL"] != System.DBNull.Value)
                                {
                                    oQ.InfoLinkURL = (string)((IDataRecord)dr)["InfoLinkURL"];
                                }
                            }
                            // The tooltip message is stored as MarketingText, which keeps any
                            // earlier value when the column is DBNull.
                            if (((IDataRecord)dr)["InfoLinkToolTipMessage"] != System.DBNull.Value)
                            {
                                oQ.MarketingText = (string)((IDataRecord)dr)["InfoLinkToolTipMessage"];
                            }
                            // From schema 94 translation runs on whatever MarketingText now holds,
                            // even when no tooltip was read.
                            if ((int)SchemaVersion >= 94)
                            {

                                oQ.MarketingText = Translate(oQ.MarketingText, TranslationTables.GrillePatternQuestion, oQ.QuestionID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                            }
                        }

                        // In remote mode every question is hidden regardless of the Visible
                        // column, while DefaultVisible still records the database value.
                        if (RemoteMode)
                        {
                            oQ.Visible = false;
                        }

                        qlist.Add(oQ);
                    }

                }
            }

            // With no questions, both the standard lookup and the answer query are skipped, and
            // the empty list is returned.
            if (qlist.Count != 0)
            {
                //added try/catch in case this causes ever break old plans
                if (WID > -1)
                {
                    // Any failure here is swallowed, so the load still finishes and
                    // DefinesStandard simply stays unset. This lookup uses only the pattern's own
                    // GPI and ignores its ancestors.
                    try
                    {
                        s = "SELECT QuestionID FROM GrillePatternToQuestionWindow ";
                        if (RemoteMode)
                            s += "WITH (NOLOCK) ";
                        s += "where WindowID = @WindowID and GPI = @GPI and DefinesStandard = 1";
                        using (IDbCommand com = Connection.CreateCommand())
                        {
                            com.CommandText = s;
                            com.CommandType = CommandType.Text;
                            ZALDETIA.LocalDataAccess.DBFactory.AddParameterInt32(com, "@WindowID", WID);
                            ZALDETIA.LocalDataAccess.DBFactory.AddParameterInt32(com, "@GPI", GPI);

                            using (IDataReader dr2 = com.ExecuteReader())
                            {
                                while (dr2.Read())
                                {
                                    // GetGUID converts the raw value for the given provider type.
                                    // The list indexer yields null for IDs not loaded, and such
                                    // rows are ignored.
                                    Guid qid = ZALDETIA.LocalDataAccess.DBFactory.GetGUID(LocalDataProviderType, dr2[0]);
                                    Question q = qlist[qid];
                                    if (q != null)
                                    {
                                        q.DefinesStandard = true;
                                    }
                                }
                            }
                        }
                    }
                    catch
                    {
                    }
                }

                // Parameters cannot be shared between commands, so the same ancestor and own-ID
                // parameters are created again for the answer command.
                using (IDbCommand com = Connection.CreateCommand())
                {

                    com.CommandType = CommandType.Text;
                    sb = new StringBuilder();

                    if (parentGrillePatternIDs != null)
                    {
                        for (var i = 0; i <= parentGrillePatternIDs.Count - 1; i++)
                        {
                            p = com.CreateParameter();
                            p.ParameterName = "@GPI" + i;
                            p.DbType = DbType.Int32;
                            p.Value = parentGrillePatternIDs[i];
                            com.Parameters.Add(p);
                            sb.Append(string.Format("{0}{1}", sb.Length > 0 ? "," : "", p.ParameterName));
                        }
                    }

                    p = com.CreateParameter();
                    p.ParameterName = "@GPI";
                    p.DbType = DbType.Int32;
                    p.Value = GPI;
                    com.Parameters.Add(p);

                    sb.Append(string.Format("{0}{1}", sb.Length > 0 ? "," : "", p.ParameterName));

                    // Selects the answers of every question linked through
                    // GrillePatternQuestionToAnswer under any pattern in the same IN list.
                    s = "SELECT GrillePatternQuestionToAnswer.QuestionID, GrillePatternAnswer.* ";
                    // Hover text exists only from schema 88. It is selected under the same
                    // condition that adds the GPAH join below, so the alias always resolves.
                    if ((int)SchemaVersion >= 88)
                    {
                        s += ",GPAH.Text AS HoverText ";
                    }
                    s += " FROM ( GrillePatternQuestionToAnswer ";
                    if (RemoteMode)
                        s += "WITH (NOLOCK) ";
                    s += "INNER JOIN GrillePatternAnswer ";
                    if (RemoteMode)
                        s += "WITH (NOLOCK) ";
                    s += "ON GrillePatternQuestionToAnswer.AnswerID = GrillePatternAnswer.AnswerID ) ";

                    if ((int)SchemaVersion >= 88)
                    {
                        s += " LEFT OUTER JOIN GrillePatternAnswerHoverData GPAH ";
                        if (RemoteMode)
                            s += " WITH (NOLOCK) ";
                        s += " ON GrillePatternAnswer.AnswerID=GPAH.AnswerID ";
                    }

                    s = s + " WHERE GrillePatternQuestionToAnswer.GPI IN (" + sb.ToString() + ")";

                    // Ordering by QuestionID keeps each question's answers in consecutive rows,
                    // which the reader loop relies on by switching questions only when the ID
                    // changes. AnswerOrder then orders answers within each question.
                    s += " ORDER BY GrillePatternQuestionToAnswer.QuestionID, GrillePatternAnswer.AnswerOrder";

                    com.CommandText = s;

                    bool A_Level_PG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Answer_For_GpiWidWsidClientbColid_QuestionID, UsedProductGroupObjectFilterTypes);
                    bool A_Std_PG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Answer_Std, UsedProductGroupObjectFilterTypes);
                    // Holds the answer IDs already added to the current question. Because it is
                    // cleared on each question change, an answer linked through both a parent and
                    // a child pattern is added only once per question.
                    Dictionary<Guid, bool> dct;
                    using (IDataReader dr = com.ExecuteReader())
                    {
                        dct = new Dictionary<Guid, bool>();
                        Question oQ = null;
                        // MarketingTextIndex and URLIndex record whether the optional info-link
                        // columns exist, since GrillePatternAnswer.* may or may not include them.
                        int MarketingTextIndex = -1;
                        int URLIndex = -1;
                        for (int i = 0; i < dr.FieldCount; i++)
                        {
                            switch (dr.GetName(i))
                            {
                                case "InfoLinkIconURL":
                                    MarketingTextIndex = i;
                                    break;
                                case "InfoLinkURL":
                                    URLIndex = i;
                                    break;
                            }
                        }

                        while (dr.Read())
                        {
                            // The question ID is converted through GetGUID so it compares equal to
                            // the keys in qlist whatever type the provider returns.
                            Guid qID = ZALDETIA.LocalDataAccess.DBFactory.GetGUID(LocalDataProviderType, ((IDataRecord)dr)["QuestionID"]);

                            // A new question starts whenever the ID differs from the current one.
                            // Example: rows (Q1,A1), (Q1,A2), (Q2,A3) clear dct and switch to Q2
                            // at the third row. For an unknown question oQ stays null, so each of
                            // its rows repeats the lookup and is skipped.
                            if (oQ == null || oQ.QuestionID != qID)
                            {
                                dct.Clear();
                                oQ = qlist[qID];
                                if (oQ == null)
                                {
                                    continue;
                                }
                            }

                            Answer oA = new Answer();
                            oA.ID = new Guid(((IDataRecord)dr)["AnswerID"].ToString());
                            oA.DisplayName = Translate(((IDataRecord)dr)["DisplayName"].ToString(), TranslationTables.GrillePatternAnswer, oA.ID.ToString(), "DisplayName", EnableTranslator, Translator);


                            // The stored help image name is trimmed, so one made only of spaces
                            // ends up empty and does not set HasHelp.
                            if (((IDataRecord)dr)["HelpImage"] != System.DBNull.Value)
                            {
                                oA.HelpImage = ((IDataRecord)dr)["HelpImage"].ToString().Trim();
                                // HasHelp is set once any answer has a non-empty HelpImage, and
                                // later answers do not clear it.
                                if (!string.IsNullOrEmpty(oA.HelpImage)) oQ.HasHelp = true;
                            }

                            if (((IDataRecord)dr)["HelpDescription"] != System.DBNull.Value)
                            {
                                // The help description is translated first and then trimmed.
                                oA.HelpDescription = Translate(((IDataRecord)dr)["HelpDescription"].ToString(), TranslationTables.GrillePatternAnswer, oA.ID.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();
                            }

                            // When BackendName is DBNull, the raw untranslated DisplayName is
                            // used; if that is also DBNull, the cast throws.
                            if (((IDataRecord)dr)["BackendName"] != System.DBNull.Value)
                            {
                                oA.BackendName = (string)((IDataRecord)dr)["BackendName"];
                            }
                            else
                            {
                                oA.BackendName = (string)((IDataRecord)dr)["DisplayName"];
                            }

                            // Errors reading CustomReportValue, such as the column being absent,
                            // are swallowed, leaving the default value.
                            try
                            {
                                if (((IDataRecord)dr)["CustomReportValue"] != System.DBNull.Value)
                                {
                                    oA.CustomReportValue = (string)((IDataRecord)dr)["CustomReportValue"];
                                }
                            }
                            catch { }

                            // AnswerOrder is required: Convert.ToInt32 on DBNull throws and aborts
                            // the load.
                            oA.Order = Convert.ToInt32(((IDataRecord)dr)["AnswerOrder"]);

                            if (((IDataRecord)dr)["FloatValue"] != System.DBNull.Value)
                            {
                                // Read as double and narrowed to float, so values keep only about
                                // seven significant digits.
                                oA.FloatValue = (float)Convert.ToDouble(((IDataRecord)dr)["FloatValue"]);
                            }

                            // s2 is null for a DBNull column. After translation it is assigned
                            // only when non-null, otherwise StringValue keeps its default.
                            string s2 = ((IDataRecord)dr)["StringValue"] != System.DBNull.Value ? ((IDataRecord)dr)["StringValue"].ToString() : null;
                            s2 = Translate(s2, WeltaRia.TranslationTables.GrillePatternAnswer, oA.ID.ToString(), "StringValue", EnableTranslator, Translator);

                            if (s2 != null)
                            {
                                oA.StringValue = s2;
                            }

                            // The short-circuit means the HoverText column is touched only on
                            // schema 88 or later, where the join adds it.
                            if ((int)SchemaVersion >= 88 && ((IDataRecord)dr)["HoverText"] != System.DBNull.Value)
                            {
                                oA.HoverText = Translate(((IDataRecord)dr)["HoverText"].ToString(), TranslationTables.GrillePatternAnswerHoverData, oA.ID.ToString(), "Text", EnableTranslator, Translator);
                            }

                            // URLIndex guards access so schemas without InfoLinkURL are never
                            // asked for it by name.
                            if ((URLIndex >= 0 && ((IDataRecord)dr)["InfoLinkURL"] != System.DBNull.Value))
                            {
                                // As with questions, translation of answer links starts at schema
                                // 98; older schemas keep the raw text.
                                if ((int)SchemaVersion >= 98)
                                {
                                    oA.InfoLinkURL = Translate(((IDataRecord)dr)["InfoLinkURL"].ToString(), TranslationTables.GrillePatternAnswer, oA.ID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
                                }
                                else
                                {
                                    oA.InfoLinkURL = ((IDataRecord)dr)["InfoLinkURL"].ToString();
                                }
                            }

                            // The InfoLinkIconURL probe also gates reading InfoLinkToolTipMessage,
                            // so the two columns are assumed to appear together.
                            if (MarketingTextIndex >= 0)
                            {
                                if ((int)SchemaVersion >= 98)
                                {
                                    if (((IDataRecord)dr)["InfoLinkIconURL"] != System.DBNull.Value)
                                    {
                                        oA.InfoLinkIconURL = Translate(((IDataRecord)dr)["InfoLinkIconURL"].ToString(), TranslationTables.GrillePatternAnswer, oA.ID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
                                    }

                                    if (((IDataRecord)dr)["InfoLinkToolTipMessage"] != System.DBNull.Value)
                                    {
                                        oA.InfoLinkToolTipMessage = Translate(((IDataRecord)dr)["InfoLinkToolTipMessage"].ToString(), TranslationTables.GrillePatternAnswer, oA.ID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                                    }
                                }
                                else
                                {
                                    if (((IDataRecord)dr)["InfoLinkIconURL"] != System.DBNull.Value)
                                    {
                                        oA.InfoLinkIconURL = ((IDataRecord)dr)["InfoLinkIconURL"].ToString();
                                    }
                                    if (((IDataRecord)dr)["InfoLinkToolTipMessage"] != System.DBNull.Value)
                                    {
                                        oA.InfoLinkToolTipMessage = ((IDataRecord)dr)["InfoLinkToolTipMessage"].ToString();
                                    }
                                }
                            }


                            // Same precedence as for questions: the specific lookup first, then
                            // the standard lookup only if the result is still NormalDisplay. The
                            // specific key includes the question ID, so one answer can be filtered
                            // differently under different questions.
                            FilteringTypes oFilteringType = FilteringTypes.NormalDisplay;
                            oA.ActiveProductGroup = null;
                            if (A_Level_PG)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.Answer_For_GpiWidWsidClientbColid_QuestionID, WSID, WID, GPI, oQ.QuestionID, oA.ID);
                                oFilteringType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oA);
                            }

                            if (A_Std_PG && (oFilteringType == FilteringTypes.NormalDisplay))
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.Answer_Std, oA.ID);
                                oFilteringType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oA);
                            }

                            oA.FilterType = oFilteringType;

                            // Unlike questions, answers are not forced hidden in remote mode; both
                            // Visible and DefaultVisible take the database value.
                            bool b = Convert.ToBoolean(Convert.ToInt32(((IDataRecord)dr)["Visible"]));
                            oA.Visible = b;
                            oA.DefaultVisible = b;
                            // The first occurrence of an answer ID within a question is kept, and
                            // later duplicates are dropped even though they were still translated
                            // and filtered.
                            if (!dct.ContainsKey(oA.ID))
                            {
                                oQ.Answers.Add(oA);
                                dct[oA.ID] = true;
                            }
                        }
                    }
                }
            }
            // Questions appear in question order, each carrying its answers in answer order.
            return qlist;
        }

        #endregion Questions, Answers, Help Images etc
        /// <summary>
        /// Get list of parent grille pattern ids, separated by comma
        /// </summary>
        /// <param name="GPI"></param>
        /// <param name="Connection"></param>
        /// <param name="RemoteMode"></param>
        /// <param name="SchemaVersion"></param>
        /// <returns></returns>
        internal static string GetParentGrillePatternIDString(int GPI, IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion)
        {
            // Holds the ancestor IDs, nearest parent first, as returned by
            // GetParentGrillePatternIDs.
            List<int> allIds;
            //if no parent, should return empty string
            StringBuilder stringBuilder = new StringBuilder(10);
            // Below schema 63 no query is made and the empty string is returned. Otherwise parents
            // [12, 5] become "12,5".
            if ((int)SchemaVersion >= 63)
            {
                allIds = GetParentGrillePatternIDs(GPI, Connection, RemoteMode, SchemaVersion);

                if (allIds != null)
                {
                    foreach (int item in allIds)
                    {
                        // The comma goes before every item except the first, so there is no
                        // leading or trailing separator.
                        if (stringBuilder.Length > 0)
                        {
                            stringBuilder.Append(",");
                        }
                        stringBuilder.Append(item.ToString());
                    }
                }
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Gets list of parent grille pattern ids, nearest parent first
        /// </summary>
        /// <param name="GPI"></param>
        /// <param name="Connection"></param>
        /// <param name="RemoteMode"></param>
        /// <param name="SchemaVersion"></param>
        /// <returns></returns>
        internal static List<int> GetParentGrillePatternIDs(int GPI, IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion)
        {
            // Null for old schemas distinguishes "parents not supported" from an empty list
            // meaning "no parents".
            if ((int)SchemaVersion < 63)
            {
                return null;
            }
            string commandText = "";
            string withEqualNoLock = "";
            int currentGPI;
            List<int> parentList = new List<int>();
            IDbDataParameter parameter;           

            // The hint is spliced into the SQL text only in remote mode; otherwise it formats to
            // nothing.
            if (RemoteMode)
                withEqualNoLock = "WITH (NOLOCK)";

            //first, load all the parents ids of this group

            commandText = string.Format("SELECT ParentGrillePatternID FROM GrillePattern {0} WHERE gpi=@GPI", withEqualNoLock);

            // One command is reused for every level of the walk, and only its @GPI parameter
            // changes.
            using (IDbCommand com = Connection.CreateCommand())
            {
                com.CommandType = System.Data.CommandType.Text;
                com.CommandText = commandText;
                // The walk starts from the requested pattern, which is never added to the list
                // itself.
                currentGPI = GPI;
                // Each pass looks up the parent of currentGPI and appends it. Example: 40 has
                // parent 12, 12 has parent 5, and 5 has a null parent, so the result is [12, 5].
                do
                {
                    parameter = com.CreateParameter();
                    parameter.ParameterName = "@GPI";
                    parameter.DbType = DbType.Int32;
                    parameter.Value = currentGPI;
                    // Parameters are cleared before the new one is added, so only one @GPI is
                    // bound on each pass.
                    com.Parameters.Clear();
                    com.Parameters.Add(parameter);
                    // Reset before reading, so a missing row, a null parent or a cycle all end the
                    // loop.
                    currentGPI = -1;
                    using (IDataReader dataReader = com.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            if (dataReader["ParentGrillePatternID"] != System.DBNull.Value)
                            {
                                currentGPI = Convert.ToInt32(dataReader["ParentGrillePatternID"]);
                                // A pattern that is its own ancestor ends the walk.
                                if (currentGPI == GPI || parentList.Contains(currentGPI))
                                {
                                    // Example: 40 has parent 12 and 12 has parent 40, so the walk
                                    // stops with [12] instead of looping forever.
                                    currentGPI = -1;
                                    break;
                                }
                                // A negative parent ID is still added but ends the walk, because
                                // the loop continues only while currentGPI is zero or more.
                                parentList.Add(currentGPI);
                            }
                            else
                            {
                                currentGPI = -1;
                                break;
                            }
                        }
                    }
                }
                while (currentGPI >= 0);
            }

            // Empty when the pattern has no parent or does not exist.
            return parentList;
        }

        #endregion
    }
}
