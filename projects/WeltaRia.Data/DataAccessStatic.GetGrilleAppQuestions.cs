/*
 * Loads a grille app's questions and their answers from the database into a QuestionList,
 * translating display text and giving each question and answer a filter type from product-group
 * lookups and centralized product filter rules. The question loader runs up to three queries on
 * the same connection in a fixed order. Questions come first, then standard-defining flags, then
 * answers. The later two find their question by ID through the list's indexer, so they depend on
 * the first. The same oProductGroupKey object is refilled with SetData before every lookup. The
 * remaining helpers read every question display name, copy library and data-access context onto
 * windows, grille apps, patterns and parametrics, load transformation mappings for a set of
 * window-set IDs, and load configurator settings into a dictionary.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;

using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using ZALDETIA.LocalDataAccess;
using System.Data.SqlClient;

#endregion

namespace WeltaRia.Data
{
    /// <summary>
    /// Internal data helper methods.
    /// </summary>
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Works in three steps. It reads the questions for GAI in questionorder, and for each one
        /// it derives FilterType, Visible and the schema-dependent flags. When at least one
        /// question was read, it marks the questions that define a standard for window WID, then
        /// reads all answers for GAI and attaches each one to its question. The product-group and
        /// CPF flags are computed once, before any row is read, and apply to every row.
        /// </summary>
        internal static QuestionList GetGrilleAppQuestions(int GAI
            , int WID
            , int WSID
            , bool bUseProductGroups
            , ProductGroupKey oProductGroupKey
            , IDbConnection Connection
            , LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes
            , clsProductGroupsHelper ProductGroupHelper
            , Guid ClientID
            , string BusinessSegmentCode
            , Hashtable ProductGroups
            , DBSchemaVersions SchemaVersion
            , bool EnableTranslator
            , Translator Translator
            , bool RemoteMode
            , DataProviderType? LocalDataProviderType
            , CentralizedProductFilterRuleSet cpfRuleSets
            , FilteringTypes GrilleFilterType)
        {
            //local variables
            string sTemp;

            // Product-group filtering of questions happens only when bUseProductGroups is true and
            // the matching flag is set in UsedProductGroupObjectFilterTypes; otherwise each
            // question's lookup is skipped and its filter type stays None.
            bool bActiveGrilleStyleQuestionProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleStyleQuestion, UsedProductGroupObjectFilterTypes);
            bool bActiveGrilleAppQuestionProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleAppQuestion, UsedProductGroupObjectFilterTypes);
           
            // Unlike the two flags above, this one ignores bUseProductGroups. It needs a non-null,
            // non-empty rule set whose own UsedFilterTypes include the GrilleAppQuestion flag.
            bool bActiveGrilleStyleQuestionCPFRules = cpfRuleSets != null && cpfRuleSets.Count > 0 && (LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleAppQuestion, cpfRuleSets.UsedFilterTypes));
            

            // Both arguments are passed by ref, so the rule set and key used by the row loop are
            // whatever this call leaves in them.
            if (bActiveGrilleStyleQuestionCPFRules && cpfRuleSets != null)
            {
                // BuildProductFilterRulesHash()
                BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);
            }

            // Shared by the question loop and the answer loop; each row resets it to None before
            // its own lookups.
            FilteringTypes ObjectFilterType;

            // At schema Version24 and later in RemoteMode, the MatchingLevel column is added from
            // the BML alias joined further down.
            sTemp = "SELECT GrilleAppQuestion.*";
            //schema v24+ Adding BoneyardMatchingLevel info from BoneyardMatchingLevels table
            if (RemoteMode && SchemaVersion >= DBSchemaVersions.Version24)
            {
                sTemp = sTemp + ",BML.MatchingLevel";
            }

            sTemp = sTemp + " FROM ";
            // Sqlite gets plain chained INNER JOINs. Other providers get the nested join form,
            // with WITH (NOLOCK) table hints added only in RemoteMode, because that hint syntax
            // belongs to SQL Server.
            if (LocalDataProviderType.HasValue && LocalDataProviderType == DataProviderType.Sqlite)
            {
                sTemp = sTemp + "GrilleApp " +
                        "INNER JOIN GrilleAppToQuestion ON GrilleApp.GAI = GrilleAppToQuestion.GAI " +
                        "INNER JOIN GrilleAppQuestion ON GrilleAppQuestion.QuestionID = GrilleAppToQuestion.QuestionID";
            }
            else
            {
                sTemp = sTemp + "GrilleApp ";
                if (RemoteMode)
                {
                    sTemp = sTemp + "WITH (NOLOCK) ";
                }
                sTemp = sTemp + "INNER JOIN (GrilleAppQuestion INNER JOIN GrilleAppToQuestion ";
                if (RemoteMode)
                {
                    sTemp = sTemp + "WITH (NOLOCK) ";
                }
                sTemp = sTemp + "ON GrilleAppQuestion.QuestionID = GrilleAppToQuestion.QuestionID) ON GrilleApp.GAI = GrilleAppToQuestion.GAI ";

                //schema v24+ linking BoneyardMatchingLevels table to bring in values to match StandardMatchingLevels as we load the items into the GridFacetConcreteAttributeProductGrouping
                if (RemoteMode && SchemaVersion >= DBSchemaVersions.Version24)
                {
                    sTemp = sTemp + "LEFT OUTER JOIN dbo.BoneyardMatchingLevels BML WITH (NOLOCK) ON BML.BoneyardMatchingLevelID = GrilleAppQuestion.BoneyardMatchingLevelID";
                }
            }

            // Rows come back in questionorder, so the list's insertion order follows that column.
            sTemp = sTemp + " WHERE GrilleAppToQuestion.GAI = @GAI ORDER BY questionorder";

            QuestionList QuestionList = new QuestionList();

            using (IDbCommand oCommand = Connection.CreateCommand())
            {
                oCommand.CommandType = CommandType.Text;
                oCommand.CommandText = sTemp;
                // The GAI value is passed as a parameter instead of being concatenated into the
                // SQL text.
                DBFactory.AddParameterInt32(oCommand, "@GAI", GAI);

                using (IDataReader oReader = oCommand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        Question Question = new Question();

                        // Parsing the column's string form accepts both a native Guid value and a
                        // textual GUID from the provider.
                        Question.QuestionID = new Guid(oReader["QuestionID"].ToString());
                        Question.QuestionType = (QuestionTypes)Convert.ToInt32(oReader["QuestionType"]);
                        // The flag is stored as a number: 0 becomes false and any other integer,
                        // for example 1, becomes true. Other boolean columns below use the same
                        // pattern.
                        Question.UOMConversion = Convert.ToBoolean(Convert.ToInt32(oReader["uomConversion"]));
                        // Translation is keyed by table, the question's ID text and the column
                        // name, and is applied only when EnableTranslator is set.
                        Question.DisplayName = Translate(oReader["DisplayName"].ToString(), TranslationTables.GrilleAppQuestion, Question.QuestionID.ToString(), "DisplayName", EnableTranslator, Translator);

                        // Filter the question according to GrilleAppQuestion product group.
                        // -----------------------------------------------------------------
                        ObjectFilterType = FilteringTypes.None;
                        // Cleared before the helper runs, so a question matching no product group
                        // never keeps an earlier value.
                        Question.ActiveProductGroup = null;
                        // Precedence works like this. The style-question product group is checked
                        // first. The app-question product group is checked only if the first gave
                        // None. CPF rules, when they apply, overwrite both. For example, if the
                        // first lookup gives a non-None result, the second is skipped, and a CPF
                        // result then replaces it.
                        if (bActiveGrilleStyleQuestionProductGroups)
                        {
                            // The key carries window set, window, grille app and question, so a
                            // style-level match is specific to this window context.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleStyleQuestion, WSID, WID, GAI, Question.QuestionID);
                            ObjectFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, Question);
                        }

                        // Filter the question according to GrilleAppQuestion CPF product group.
                        // -----------------------------------------------------------------
                        if (bActiveGrilleAppQuestionProductGroups && ObjectFilterType == FilteringTypes.None)
                        {
                            // This key holds only the question ID, so the match applies to the
                            // question wherever it is used.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleAppQuestion, Question.QuestionID);
                            ObjectFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, Question);
                        }

                        // CPF rules run only when the grille's own filter type is None or
                        // CaseSenstive. Their result is assigned unconditionally and replaces any
                        // product-group result.
                        if ((GrilleFilterType == FilteringTypes.None ||  GrilleFilterType == FilteringTypes.CaseSenstive) && bActiveGrilleStyleQuestionCPFRules)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleAppQuestion, (Guid?)Question.QuestionID, (Guid?)null, (int?)null, (int?)null);
                            ObjectFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                        }

                        // The answer loop later reads this value to decide whether CPF rules are
                        // applied to the question's answers.
                        Question.FilterType = ObjectFilterType;
                        // ------------------------------------------------
                        bool bQuestionVisible = Convert.ToBoolean(Convert.ToInt32(oReader["Visible"]));
                        // DefaultVisible keeps the loaded value after Visible itself is changed.
                        Question.Visible = bQuestionVisible;
                        Question.DefaultVisible = bQuestionVisible;
                        // ------------------------------------------------
                        Question.BackendName = (string) oReader["BackendName"];
                        // -------------------------------------------------
                        if (oReader["QuestionOrder"] != DBNull.Value)
                        {
                            // A null QuestionOrder leaves the property at its default.
                            Question.QuestionOrder = Convert.ToInt32(oReader["QuestionOrder"]);
                        }
                        // -------------------------------------------------
                        if (SchemaVersion >= DBSchemaVersions.Version3)
                        {
                            // These columns are read only at schema versions that have them;
                            // reading a column the result set lacks makes the reader's indexer
                            // throw.
                            if (oReader["IncludeInAttributeDisplay"] != DBNull.Value)
                            {
                                Question.IncludeInAttributeDisplay = Convert.ToBoolean(Convert.ToInt32(oReader["IncludeInAttributeDisplay"]));
                            }
                        }

                        if (SchemaVersion >= DBSchemaVersions.Version33)
                        {
                            if (oReader["ConsistencyCheck"] != DBNull.Value)
                            {
                                Question.CheckConsistency =  Convert.ToBoolean(Convert.ToInt32(oReader["ConsistencyCheck"]));
                            }

                            if (oReader["ConsistencyCheckLockedForExternal"] != DBNull.Value)
                            {
                                Question.InconsistencyCheckLocked = Convert.ToBoolean(Convert.ToInt32(oReader["ConsistencyCheckLockedForExternal"]));
                            }
                        }

                        // -------------------------------------------------
                        try
                        {
                            // Any failure, such as a missing column or a failed conversion, is
                            // swallowed and leaves ExcludeFromHash at its default. The same holds
                            // for UnansweredStopType below.
                            if (oReader["ExcludeFromHash"] != DBNull.Value)
                                Question.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(oReader["ExcludeFromHash"]));
                        }
                        catch {}
                        // -------------------------------------------------
                        try
                        {
                            if (oReader["UnansweredStopType"] != DBNull.Value)
                                Question.UnansweredStopType = (StopTypeEnum) Convert.ToInt32(oReader["UnansweredStopType"]);
                        }
                        catch { }
                        // -------------------------------------------------
                        if (SchemaVersion >= DBSchemaVersions.Version66)
                        {
                            if (oReader["AllowDrawingPreview"] != DBNull.Value)
                            {
                                // Converted straight to boolean, not through Int32 as the other
                                // flags are, so the reader can return this column as a bool.
                                Question.AllowDrawingPreview = Convert.ToBoolean(oReader["AllowDrawingPreview"]);
                            }
                        }
                        // -------------------------------------------------
                        if (SchemaVersion >= DBSchemaVersions.Version94)
                        {
                            // At Version94 and later MarketingText is always assigned. A null
                            // tooltip becomes an empty string before translation.
                            var tempValue = oReader["InfoLinkToolTipMessage"];
                            string Value = string.Empty;

                            if(tempValue != DBNull.Value)
                            {
                                Value = tempValue.ToString();
                            }
                            Question.MarketingText = Translate(Value, TranslationTables.GrilleAppQuestion, Question.QuestionID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                        }

                        // Questions are added in reader order, which is questionorder.
                        QuestionList.Add(Question);
                    }
                }
            }

            // With no questions, the standards and answers queries are skipped and an empty list
            // is returned.
            if (QuestionList.Count != 0)
            {
                // Populate the DefineStandard property for the Questions that are defined as Standard in the configurator
                // Yes this is a hack, because in the original code there wasn't enough time to split the tetris blocks 
                // to perform load and save according to the actual structure...
                // And we don't wish to pass the grille's Standards collection.
                // -----------------------------------------------------------------------------------------------------
                if (WID > -1)
                {
                    // This runs only when a window ID is given (WID > -1). Any failure is
                    // swallowed, and every question then keeps DefinesStandard at its default.
                    try
                    {

                        sTemp = "SELECT QuestionID FROM GrilleAppToQuestionWindow ";

                        if (RemoteMode)
                        {
                            sTemp = sTemp + "WITH (NOLOCK) ";
                        }

                        sTemp = sTemp + "where WindowID = @WindowID and GAI = @GAI and DefinesStandard = 1";

                        using (IDbCommand cmd = Connection.CreateCommand())
                        {
                            cmd.CommandText = sTemp;
                            cmd.CommandType = CommandType.Text;
                            DBFactory.AddParameterInt32(cmd, "@WindowID", WID);
                            DBFactory.AddParameterInt32(cmd, "@GAI", GAI);

                            using (IDataReader dr = cmd.ExecuteReader())
                            {
                                while (dr.Read())
                                {
                                    // DBFactory.GetGUID reads the value according to the local
                                    // provider type, here and in the answer loop.
                                    Guid qid = DBFactory.GetGUID(LocalDataProviderType, dr[0]);
                                    // A QuestionID that is not in the list gives null and is
                                    // skipped.
                                    Question q = QuestionList[qid];
                                    if (q != null)
                                    {
                                        q.DefinesStandard = true;
                                    }
                                }
                            }
                        }
                    }
                    catch { }

                }

                // Load rest of data constituting each gridquestion
                // -------------------------------------------------
                StringBuilder sb = new StringBuilder();
                string strWithNoLock;

                // Computed once and placed after every table in the answer query, so RemoteMode
                // decides the hints for all of them.
                strWithNoLock = RemoteMode ? "WITH (NOLOCK) " : string.Empty;

                // The hover-text column and its LEFT OUTER JOIN both depend on the same
                // HasAnswerHoverText test, so the selected GAAHD.Text always has its join.
                sb.AppendLine("SELECT GrilleAppQuestionToAnswer.QuestionID, GrilleAppAnswer.* " + ((HasAnswerHoverText(SchemaVersion)) ? ", GAAHD.Text " : ""));
                sb.AppendLine("FROM (( ");
                sb.AppendLine("    ( ");
                sb.AppendLine("        GrilleAppQuestion " + strWithNoLock);
                sb.AppendLine("        INNER JOIN GrilleAppQuestionToAnswer " + strWithNoLock + "ON GrilleAppQuestion.QuestionID = GrilleAppQuestionToAnswer.QuestionID ");
                sb.AppendLine("        ) INNER JOIN GrilleApp " + strWithNoLock + "ON GrilleAppQuestionToAnswer.GAI = GrilleApp.GAI ");
                sb.AppendLine("    ) ");
                sb.AppendLine("INNER JOIN GrilleAppAnswer " + strWithNoLock + "ON GrilleAppQuestionToAnswer.AnswerID = GrilleAppAnswer.AnswerID) ");

                if (HasAnswerHoverText(SchemaVersion))
                {
                    sb.AppendLine("LEFT OUTER JOIN GrilleAppAnswerHoverData GAAHD " + strWithNoLock + "ON GrilleAppAnswer.AnswerID = GAAHD.AnswerID ");
                }

                sb.AppendLine("WHERE GrilleAppQuestionToAnswer.GAI = @GrilleAppID ");
                // Sorting by QuestionID and then AnswerOrder means each question's Answers
                // collection is filled in AnswerOrder.
                sb.AppendLine("ORDER BY GrilleAppQuestionToAnswer.QuestionID, GrilleAppAnswer.AnswerOrder ");

                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.CommandType = CommandType.Text;
                    DBFactory.AddParameterInt32(cmd, "@GrilleAppID", GAI);

                    // Three answer-level flags, computed once. The first two are product-group
                    // lookups gated by bUseProductGroups and UsedProductGroupObjectFilterTypes.
                    // The third depends only on the CPF rule set containing the
                    // GrilleAppQuestionAnswer flag.
                    bool bActiveGrilleStyleAnswerProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleStyleAnswer, UsedProductGroupObjectFilterTypes);
                    bool bActiveGrilleStyleAnswerCPFRules = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleAppAnswer, UsedProductGroupObjectFilterTypes);
                    bool bActiveGrilleStyleQuestionAnswerCPFRules = cpfRuleSets != null && cpfRuleSets.Count > 0 && (LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleAppQuestionAnswer, cpfRuleSets.UsedFilterTypes));
                    
                    if (bActiveGrilleStyleQuestionAnswerCPFRules && (cpfRuleSets != null))
                    {
                        // The rule hash is built again here, so when both the question and answer
                        // CPF flags are active, BuildProductFilterRulesHash runs twice.
                        BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);
                    }

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Guid questionID = DBFactory.GetGUID(LocalDataProviderType, dr["QuestionID"]);
                            // Find the corresponding question and fill in the answers
                            // -------------------------------------------------------
                            Question Question = QuestionList[questionID];

                            // Answers whose question is not in the list are dropped.
                            if (Question != null)
                            {
                                Answer Answer = new Answer();

                                Answer.ID = new Guid(dr["AnswerID"].ToString());
                                Answer.DisplayName = Translate(dr["DisplayName"].ToString(), TranslationTables.GrilleAppAnswer, Answer.ID.ToString(), "DisplayName", EnableTranslator, Translator);

                                if (dr["HelpImage"] != DBNull.Value)
                                {
                                    // The image name is trimmed before the emptiness test, so a
                                    // value made only of spaces does not set HasHelp.
                                    Answer.HelpImage = ((string)dr["HelpImage"]).Trim();
                                    // HasHelp is set once any answer has a non-empty HelpImage,
                                    // and later answers do not clear it.
                                    if (!String.IsNullOrEmpty(Answer.HelpImage)) Question.HasHelp = true;
                                }

                                if (dr["HelpDescription"] != DBNull.Value)
                                    Answer.HelpDescription = Translate(dr["HelpDescription"].ToString(), TranslationTables.GrilleAppAnswer, Answer.ID.ToString(), "HelpDescription", EnableTranslator, Translator).Trim();

                                // When BackendName is null, the untranslated DisplayName from the
                                // row is used instead of the translated one.
                                if (dr["BackendName"] != DBNull.Value)
                                    Answer.BackendName = (string)dr["BackendName"];
                                else
                                    Answer.BackendName = (string)dr["DisplayName"];

                                // Any failure reading CustomReportValue is swallowed, leaving it
                                // unset.
                                try
                                {
                                    if (dr["CustomReportValue"] != DBNull.Value)
                                        Answer.CustomReportValue = (string)dr["CustomReportValue"];
                                }
                                catch {}

                                Answer.Order = Convert.ToInt32(dr["AnswerOrder"]);

                                // The value is read as double and narrowed to float, so it can
                                // lose precision.
                                if (dr["FloatValue"] != DBNull.Value)
                                    Answer.FloatValue = (float)Convert.ToDouble(dr["FloatValue"]);

                                string TempStringValue;

                                if (dr["StringValue"] == DBNull.Value)
                                    TempStringValue = null;
                                else
                                    TempStringValue = dr["StringValue"].ToString();
                                    
                                // A null StringValue is still passed to Translate.
                                // Answer.StringValue is assigned only when a non-null result comes
                                // back, otherwise it keeps its default.
                                TempStringValue = Translate(TempStringValue, TranslationTables.GrilleAppAnswer, Answer.ID.ToString(), "StringValue", EnableTranslator, Translator);
                                if (TempStringValue != null)
                                    Answer.StringValue = TempStringValue;

                                // Filter the answer according to answer product group.
                                // -----------------------------------------------------
                                ObjectFilterType = FilteringTypes.None;
                                // The same product-group precedence as for questions is used, with
                                // keys that include the answer ID.
                                Answer.ActiveProductGroup = null;
                                if (bActiveGrilleStyleAnswerProductGroups)
                                {
                                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleStyleAnswer, WSID, WID, GAI, Question.QuestionID, Answer.ID);
                                    ObjectFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, Answer);
                                }

                                if ( bActiveGrilleStyleAnswerCPFRules && (ObjectFilterType == FilteringTypes.None))
                                {
                                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleAppAnswer, Answer.ID);
                                    ObjectFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, Answer);
                                }

                                // This depends on the parent question's computed FilterType, not
                                // on GrilleFilterType. A question filtered other than None or
                                // CaseSenstive stops CPF rules for all its answers.
                                if ((Question.FilterType == FilteringTypes.None || Question.FilterType == FilteringTypes.CaseSenstive) && bActiveGrilleStyleQuestionAnswerCPFRules)
                                {
                                    // The key holds both the question and the answer ID, so a rule
                                    // can target an answer under one particular question.
                                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleAppQuestionAnswer, (Guid?)Question.QuestionID, (Guid?)Answer.ID, (int?)null, (int?)null);
                                    ObjectFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                                }

                                Answer.FilterType = ObjectFilterType;

                                // Load visibilkty
                                bool bAnswerVisible = Convert.ToBoolean(Convert.ToInt32(dr["Visible"]));
                                Answer.Visible = bAnswerVisible;
                                Answer.DefaultVisible = bAnswerVisible;

                                if (HasAnswerHoverText(SchemaVersion))
                                {
                                    // The Text column exists only when HasAnswerHoverText added
                                    // the hover join; a missing hover row gives DBNull and leaves
                                    // HoverText unset.
                                    if (dr["Text"] != DBNull.Value)
                                        Answer.HoverText = Translate(dr["Text"].ToString(), TranslationTables.GrilleAppAnswer, Answer.ID.ToString(), "Text", EnableTranslator, Translator);
                                }
                                Question.Answers.Add(Answer);
                            }
                        }
                    }
                }
            }
           

            // The caller gets the list even when it is empty.
            return QuestionList;
        }

        /// <summary>
        /// Does anything only when PKDataMethod is SQLDMO; otherwise both lists are left untouched.
        /// A null list skips its table. The two lists are filled independently, with translated
        /// display names added in reader order.
        /// </summary>
        internal static void GetAllGrilleAppAndGrillePatternQuestionDisplayNames(
            List<string> AllGrilleAppQuestions,
            List<string> AllGrillePatternQuestions,
            IDbConnection Connection,
            bool EnableTranslator,
            Translator Translator,
            bool RemoteMode,
            PKDataMethods PKDataMethod)
        {
            if (PKDataMethod == PKDataMethods.SQLDMO)
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.CommandType = CommandType.Text;
                    string CommandText;
                    IDataReader dr;
                    if (AllGrilleAppQuestions != null)
                    {
                        CommandText = "SELECT QuestionID,DisplayName FROM GrilleAppQuestion";
                        if (RemoteMode)
                        {
                            CommandText += " WITH (NOLOCK)";
                        }
                        cmd.CommandText = CommandText;
                        try
                        {
                            // If the query fails, the method returns at once. The pattern-question
                            // query is then never run, and the lists keep whatever was already
                            // added.
                            dr = cmd.ExecuteReader();
                        }
                        catch
                        {
                            return;
                        }
                        // The reader is disposed before the same command is reused for the second
                        // table.
                        using (dr)
                        {
                            while (dr.Read())
                            {
                                AllGrilleAppQuestions.Add(
                                    Translate(dr["DisplayName"].ToString(),
                                    TranslationTables.GrilleAppQuestion, dr["QuestionID"].ToString(),
                                    "DisplayName", EnableTranslator, Translator));
                            }
                        }
                    }

                    if (AllGrillePatternQuestions != null)
                    {
                        CommandText = "SELECT QuestionID,DisplayName FROM GrillePatternQuestion";
                        if (RemoteMode)
                        {
                            CommandText += " WITH (NOLOCK)";
                        }
                        cmd.CommandText = CommandText;
                        try
                        {
                            // A failure here leaves AllGrilleAppQuestions fully filled and
                            // AllGrillePatternQuestions unchanged.
                            dr = cmd.ExecuteReader();
                        }
                        catch
                        {
                            return;
                        }
                        using (dr)
                        {
                            while (dr.Read())
                            {
                                AllGrillePatternQuestions.Add(
                                    Translate(dr["DisplayName"].ToString(),
                                    TranslationTables.GrillePatternQuestion,
                                    dr["QuestionID"].ToString(), "DisplayName",
                                    EnableTranslator, Translator));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies context from the data access object onto the window, then onto each grille app
        /// and pattern it holds. LibraryObject is assigned before any line that reads clientInfo,
        /// paradigmPerformanceList, PropertyBag, DebugMode or RemoteMode from it, so that order
        /// must be kept.
        /// </summary>
        internal static void FillWindowProperties(AWindow window, IAppDataAccess dataAccess)
        {
            // Non-RMD Configurator Properties
            window.DataAccess = (IDataAccess)dataAccess;
            // The cast through object checks the type at run time; if GetLibrary returns something
            // other than an AVSALibrary, the cast throws InvalidCastException.
            window.LibraryObject = (AVSALibrary)(object)dataAccess.GetLibrary();
            window.ConfigNameValues = dataAccess.ConfigNameValues;
            window.UserSecurityXML = dataAccess.UserSecurityXML;
            window.UserObject = dataAccess.UserObject;
            window.clientInfo = window.LibraryObject.clientInfo;
            window.paradigmPerformanceList = window.LibraryObject.paradigmPerformanceList;
            window.PropertyBag = window.LibraryObject.PropertyBag;
            window.DebugMode = window.LibraryObject.DebugMode;
            window.RemoteMode = window.LibraryObject.RemoteMode;

            // Null collections are skipped. The current Grilleapp and Grillepattern are filled
            // separately, so an item that is also in its collection is filled twice.
            if (window.AllGrilleApps != null)
            {
                foreach (AGrilleApp app in window.AllGrilleApps)
                {
                    FillGrilleAppProperties(app, dataAccess);
                }
            }

            if (window.Grilleapp != null)
            {
                FillGrilleAppProperties(window.Grilleapp, dataAccess);
            }

            if (window.AllGrillePatterns != null)
            {
                foreach (AGrillePattern pattern in window.AllGrillePatterns)
                {
                    FillGrillePatternProperties(pattern, dataAccess);
                }
            }

            if (window.Grillepattern != null)
            {
                FillGrillePatternProperties(window.Grillepattern, dataAccess);
            }
        }

        /// <summary>
        /// Unlike the window, the grille app also receives ParadigmPlusAppConfig from the library.
        /// </summary>
        internal static void FillGrilleAppProperties(AGrilleApp grilleapp, IAppDataAccess dataAccess)
        {
            grilleapp.DataAccess = (IDataAccess)dataAccess;
            grilleapp.LibraryObject = (AVSALibrary)(object)dataAccess.GetLibrary();
            grilleapp.DebugMode = grilleapp.LibraryObject.DebugMode;
            grilleapp.RemoteMode = grilleapp.LibraryObject.RemoteMode;
            grilleapp.ConfigNameValues = dataAccess.ConfigNameValues;
            grilleapp.UserSecurityXML = dataAccess.UserSecurityXML;
            grilleapp.UserObject = dataAccess.UserObject;
            grilleapp.clientInfo = grilleapp.LibraryObject.clientInfo;
            grilleapp.paradigmPerformanceList = grilleapp.LibraryObject.paradigmPerformanceList;
            grilleapp.PropertyBag = grilleapp.LibraryObject.PropertyBag;
            grilleapp.ParadigmPlusAppConfig = grilleapp.LibraryObject.ParadigmPlusAppConfig;
        }

        /// <summary>
        /// Copies the same set of properties as FillGrilleAppProperties, onto a grille pattern.
        /// </summary>
        internal static void FillGrillePatternProperties(AGrillePattern grillepattern, IAppDataAccess dataAccess)
        {
            grillepattern.DataAccess = (IDataAccess)dataAccess;
            grillepattern.LibraryObject = (AVSALibrary)(object)dataAccess.GetLibrary();
            grillepattern.DebugMode = grillepattern.LibraryObject.DebugMode;
            grillepattern.RemoteMode = grillepattern.LibraryObject.RemoteMode;
            grillepattern.ConfigNameValues = dataAccess.ConfigNameValues;
            grillepattern.UserSecurityXML = dataAccess.UserSecurityXML;
            grillepattern.UserObject = dataAccess.UserObject;
            grillepattern.clientInfo = grillepattern.LibraryObject.clientInfo;
            grillepattern.paradigmPerformanceList = grillepattern.LibraryObject.paradigmPerformanceList;
            grillepattern.PropertyBag = grillepattern.LibraryObject.PropertyBag;
            grillepattern.ParadigmPlusAppConfig = grillepattern.LibraryObject.ParadigmPlusAppConfig;
        }

        /// <summary>
        /// A parametric gets a smaller set: no DataAccess, UserSecurityXML or PropertyBag.
        /// </summary>
        internal static void FillParametricProperties(AParametric parametric, IAppDataAccess dataAccess)
        {
            parametric.LibraryObject = (AVSALibrary)(object)dataAccess.GetLibrary();
            parametric.RemoteMode = parametric.LibraryObject.RemoteMode;
            parametric.DebugMode = parametric.LibraryObject.DebugMode;
            parametric.ConfigNameValues = dataAccess.ConfigNameValues;
            parametric.UserObject = dataAccess.UserObject;
            parametric.clientInfo = parametric.LibraryObject.clientInfo;
            parametric.ParadigmPlusAppConfig = parametric.LibraryObject.ParadigmPlusAppConfig;
            parametric.paradigmPerformanceList = parametric.LibraryObject.paradigmPerformanceList;
        }

        /// <summary>
        /// Builds an IN list from the integer IDs, so the SQL text contains only formatted numbers.
        /// For example, [3, 7] gives "SELECT * FROM TransformWindowSets WHERE SourceWSID in (3,7)".
        /// A null list throws on the Count check.
        /// </summary>
        internal static List<TransformationMapping> GetTransformationMappings(List<int> SourceWSIDs, IDbConnection Connection)
        {
            List<TransformationMapping> results = new List<TransformationMapping>();
            // An empty list returns no mappings without querying.
            if (SourceWSIDs.Count == 0)
            {
                // Returning early here avoids building "in ()", which is not valid SQL.
                return results;
            }
            string sql = "SELECT * FROM TransformWindowSets WHERE SourceWSID in (";
            foreach (int SourceWSID in SourceWSIDs)
            {
                sql += SourceWSID.ToString() + ",";
            }
            // Get rid of that last comma
            if (sql[sql.Length - 1] == ',')
            {
                sql = sql.Substring(0, sql.Length - 1);
            }
            sql += ")";
            using (IDbCommand cmd = Connection.CreateCommand())
            {
                // CommandType is not set, so the command runs with the default for IDbCommand,
                // which is Text.
                cmd.CommandText = sql;

                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        TransformationMapping mapping = new TransformationMapping();
                        // Each row becomes one mapping. A source ID can appear in several rows,
                        // giving several mappings.
                        mapping.SourceWSID = Convert.ToInt32(dr["SourceWSID"]);
                        mapping.TargetBrandID = Convert.ToInt32(dr["TargetBrand"]);
                        mapping.TargetWSID = Convert.ToInt32(dr["TargetWSID"]);
                        results.Add(mapping);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Loads <para>ALL</para> entries from the table - applications should use this if there are
        /// no performance concerns as this will enable more efficient retrieval of multiple values.
        /// </summary>
        internal static Dictionary<string, string> LoadAllConfiguratorSettingsValues(SqlConnection oConnection, DBSchemaVersions SchemaVersion, bool RemoteMode, bool EnableTranslator, Translator Translator)
        {
            // get values from the database        
            Dictionary<string, string> vars_str = new Dictionary<string, string>();
            // Declared outside the loop, but reassigned for each row before it is used.
            string sConfiguratorValue = null;
            // Below schema Version42 the table is not read and an empty dictionary is returned.
            if (SchemaVersion >= DBSchemaVersions.Version42)
            {
                using (SqlCommand cmd = oConnection.CreateCommand())
                {
                    string cmdText = "SELECT ID,Value,Name FROM ConfiguratorSettings ";
                    if (RemoteMode)
                    {
                        cmdText += "WITH (NOLOCK) ";
                    }
                    cmd.CommandText = cmdText;

                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {

                            object oConfiguratorValue = dr["Value"];
                            string sName = dr["Name"].ToString();

                            // A setting whose Value is null is left out, so its name is missing
                            // from the dictionary and not mapped to null.
                            if (oConfiguratorValue != null && oConfiguratorValue != DBNull.Value)
                            {
                                sConfiguratorValue = oConfiguratorValue.ToString();

                                // The && short-circuits, so
                                // Translator.IsTranslatableConfiguratorSetting is called only when
                                // translation is enabled and the schema is Version49 or later.
                                if (EnableTranslator && SchemaVersion >= DBSchemaVersions.Version49 && Translator.IsTranslatableConfiguratorSetting(sName))
                                    sConfiguratorValue = Translate(sConfiguratorValue, TranslationTables.ConfiguratorSettings, dr["ID"].ToString(), "Value", EnableTranslator, Translator);
                                
                                // Dictionary.Add throws ArgumentException if two rows share a
                                // Name. The default comparer is case-sensitive, so names that
                                // differ only in case are both kept.
                                vars_str.Add(sName, sConfiguratorValue);
                            }
                        }
                    }
                }
            }
            // Holds only the non-null settings, and is empty below Version42.
            return vars_str;
        }
    }
}
