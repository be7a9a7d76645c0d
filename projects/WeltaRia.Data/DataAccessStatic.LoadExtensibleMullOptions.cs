/*
 * Loads, for one window set and one orientation, a mull's extensible options with their questions,
 * answers and linked value IDs, and assigns each object a filter type from product groups and rule
 * sets. LoadExtensibleMullOptions runs six reader queries in a fixed order: options, question
 * prototypes, option-to-question links, answer prototypes, question-to-answer links, and value
 * links. Each later step looks up objects built by earlier steps in local dictionaries keyed by
 * integer ID, so the order cannot change. Questions and answers are read once and then cloned for
 * each link, which gives every option its own copies. All product group and rule lookups reuse one
 * shared key object, which is set right before each lookup. Every display string goes through
 * Translate, which calls the translator only when it is enabled.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using TormeVex.ProductGroups;
using System.Diagnostics.CodeAnalysis;
using TormeVex.CentralizedProductFiltering;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {

        /// <summary>
        /// Always replaces mull.MullOptions, with an empty list when no rows match. It sets
        /// mull.MullOptionToQuestions and mull.Questions only when at least one option is found.
        /// cpfRuleSets may be null, which turns all rule checks off.
        /// </summary>
        internal static void LoadExtensibleMullOptions(Mull mull, int WSID, MullOrientations type, bool bUseProductGroups, ProductGroupKey oProductGroupKey, IDbConnection PPlusConnection, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes, DBSchemaVersions DatabaseSchemaVersion, Guid ClientID, string BizSegmentCode, clsProductGroupsHelper ProductGroupHelper, Hashtable ProductGroupHashtable, bool EnableTranslator, Translator Translator, CentralizedProductFilterRuleSet cpfRuleSets)
        {
            string strSQL;
            // One reader variable is reused by all six queries. Each using block disposes it
            // before the next query runs, so only one reader is open on the connection at a time.
            IDataReader oReader = null;
            List<MullOption> options = new List<MullOption>();
            MullOption opt = null;
            // Maps MullID to the option built from the first query. The link queries use it to
            // skip unknown IDs, and the value query uses it to reach each option's MullValueIDs.
            Dictionary<int, MullOption> oMullOptions = new Dictionary<int, MullOption>();
            // Maps MullID, then QuestionID, to that option's own clone of the question, so answers
            // can be attached to the right copy.
            Dictionary<int, Dictionary<int, ExtensibleMullQuestion>> oMullQuestions = new Dictionary<int, Dictionary<int, ExtensibleMullQuestion>>();
            int nMullID;
            // Each product group check is on only when bUseProductGroups is set and its flag
            // counts as used in UsedProductGroupObjectFilterTypes. Working these out once keeps
            // the per-row loops from repeating the test.
            bool bCheckActiveMullOptionPG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullOption_ProductGroups, UsedProductGroupObjectFilterTypes);
            bool bCheckActiveMullOptionAvailablePG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetMullOptionAvailable_ProductGroups, UsedProductGroupObjectFilterTypes);
            bool bCheckExtensibleMullQuestionPG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.ExtensibleMullQuestion_ProductGroups, UsedProductGroupObjectFilterTypes);
            bool bCheckExtensibleMullAnswerPG = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.ExtensibleMullAnswer_ProductGroups, UsedProductGroupObjectFilterTypes);

            // Both rule checks stay false unless cpfRuleSets is non-null and non-empty. The
            // orientation decides which flags are tested: Deck has its own option and availability
            // flags.
            bool bCheckMullOptionRules = false;
            bool bCheckMullOptionAvailabilityRules = false;
            if (type == MullOrientations.Deck)
            {
                bCheckMullOptionRules = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DeckMullOption_CPFRules, cpfRuleSets.UsedFilterTypes);
                bCheckMullOptionAvailabilityRules = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DeckMullOptionAvailable_CPFRules, cpfRuleSets.UsedFilterTypes);
            }
            else
            {
                // For orientations other than Deck, MullOption_CPFRules and
                // PanningMullOption_CPFRules are combined into one flags value for a single test,
                // and availability uses the window set flag.
                bCheckMullOptionRules = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullOption_CPFRules | LinkedObjectsForProductGroupsFlags.PanningMullOption_CPFRules, cpfRuleSets.UsedFilterTypes);
                bCheckMullOptionAvailabilityRules = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetMullOptionAvailable_CPFRules, cpfRuleSets.UsedFilterTypes);
            }
            

            // Question and answer rule checks use the same flags for every orientation.
            bool bCheckExtensibleMullQuestionRules = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullQuestion_CPFRules, cpfRuleSets.UsedFilterTypes));
            bool bCheckExtensibleMullAnswerRules = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullAnswer_CPFRules, cpfRuleSets.UsedFilterTypes));

            // The rules hash is built only when at least one rule check is on. Both arguments are
            // passed by ref, so every later use sees whatever instances this call leaves in
            // cpfRuleSets and oProductGroupKey.
            if (bCheckMullOptionRules || bCheckMullOptionAvailabilityRules || bCheckExtensibleMullQuestionRules || bCheckExtensibleMullAnswerRules)
                BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);

            // Get all MullOptions
            FilteringTypes eMullOptionType;
            int nQuestionID;
            int nAnswerID;
            // First query: one MullOption per mull that is linked to the window set and has the
            // requested orientation.
            using (IDbCommand oCommand = PPlusConnection.CreateCommand())
            {
                // Setup is done before CommandText is assigned. Every query in this method filters
                // on @WSID and @Orientation, so each command is set up the same way.
                SetupCommandForExtensibleMullOptions(oCommand, PPlusConnection, WSID, type);
                strSQL = "SELECT M.MullID,M.Visible,M.DisplayName,M.BackendName ";
                // HelpImage and HelpDescription exist only from this schema version on. The reader
                // loop checks the same condition before reading them, because the query does not
                // select these columns on older schemas.
                if (DatabaseSchemaVersion >= DBSchemaVersions.Version_3_22_09_00)
                {
                    strSQL += ",M.HelpImage,M.HelpDescription ";
                }
                strSQL += "FROM Mulls M INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation";

                oCommand.CommandText = strSQL;
                using (oReader = oCommand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        opt = new MullOption();
                        // The ID is read without a DBNull check, so a row with a null MullID makes
                        // Convert.ToInt32 throw.
                        nMullID = Convert.ToInt32(oReader["MullID"]);
                        opt.MullID = nMullID;
                        if (oReader["Visible"] != DBNull.Value)
                        {
                            opt.Visible = Convert.ToBoolean(oReader["Visible"]);
                        }
                        // The translation is keyed by the option's MullID as a string and the
                        // column name. The result is also the BackendName fallback below.
                        opt.DisplayName = Translate(oReader["DisplayName"].ToString(), TranslationTables.ExtensibleMull, opt.MullID.ToString(), "DisplayName", EnableTranslator, Translator);
                        if (oReader["BackendName"] != DBNull.Value)
                        {
                            opt.BackendName = oReader["BackendName"].ToString();
                        }
                        else
                        {
                            // With no BackendName stored, the option takes the translated
                            // DisplayName. Questions and answers fall back to the untranslated
                            // text instead.
                            opt.BackendName = opt.DisplayName;
                        }
                        opt.Orientation = type;
                        // Include is the result when no product group or rule check is on.
                        eMullOptionType = FilteringTypes.Include;
                        opt.ActiveProductGroup = null;
                        if (bCheckActiveMullOptionPG)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.MullOption_ProductGroups, opt.MullID);
                            // The option is passed along with the key, so the helper gets the
                            // object itself as well as its IDs.
                            eMullOptionType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey, ClientID, BizSegmentCode, opt);
                        }
                        if (bCheckActiveMullOptionAvailablePG)
                        {
                            // The availability check runs only while the result is still Include.
                            // An option already excluded by its own product group stays excluded.
                            if (eMullOptionType == FilteringTypes.Include)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.WindowSetMullOptionAvailable_ProductGroups, WSID, opt.MullID);
                                eMullOptionType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey, ClientID, BizSegmentCode, opt);
                            }
                        }
                        LinkedObjectsForProductGroups eBuildType;
                        // When rule checks are on, the rule result replaces the product group
                        // result entirely. For example, if product groups gave a value other than
                        // Include but the rule set returns Include, the option ends up Include,
                        // and the availability rule below still runs.
                        if (bCheckMullOptionRules)
                        {
                            eBuildType = type == MullOrientations.Deck ? LinkedObjectsForProductGroups.DeckMullOption_CPFRules : LinkedObjectsForProductGroups.MullOption_CPFRules;
                            oProductGroupKey.SetData(eBuildType, null, null, null, opt.MullID);
                            eMullOptionType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                        }
                        // Availability rules apply only to options that are Include or
                        // InProductGroupExcluded. Any other result is kept as it stands.
                        if (eMullOptionType == FilteringTypes.Include || eMullOptionType == FilteringTypes.InProductGroupExcluded)
                        {
                            if (bCheckMullOptionAvailabilityRules)
                            {
                                eBuildType = type == MullOrientations.Deck ? LinkedObjectsForProductGroups.DeckMullOptionAvailable_CPFRules : LinkedObjectsForProductGroups.WindowSetMullOptionAvailable_CPFRules;
                                oProductGroupKey.SetData(eBuildType, null, null, null, opt.MullID);
                                eMullOptionType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                            }
                        }
                        // Every option is kept whatever its filter type. Filtering is recorded on
                        // the object, and no row is dropped.
                        opt.FilterType = eMullOptionType;

                        if (DatabaseSchemaVersion >= DBSchemaVersions.Version_3_22_09_00)
                        {
                            if (oReader["HelpImage"] != DBNull.Value)
                            {
                                opt.HelpImage = Convert.ToString(oReader["HelpImage"]);
                            }
                            if (oReader["HelpDescription"] != DBNull.Value)
                            {
                                opt.HelpDescription = Translate(oReader["HelpDescription"].ToString(), TranslationTables.ExtensibleMull, nMullID.ToString(), "HelpDescription", EnableTranslator, Translator);
                            }
                        }

                        // A duplicate MullID row would add a second entry to the list, while the
                        // dictionary would point only to the last one read.
                        options.Add(opt);
                        // The ID list is created here so the value query at the end can append to
                        // it through oMullOptions.
                        opt.MullValueIDs = new List<Guid>();
                        oMullOptions[nMullID] = opt;
                    }
                    
                }//dispose our reader
            }//dispose our command
            // Assigned before the count check, so an empty result clears any options the mull had
            // before.
            mull.MullOptions = options;

            if (mull.MullOptions != null && mull.MullOptions.Count > 0)
            {
                // Get questions associated with MullOptions
                ExtensibleMullQuestionList oQuestions = new ExtensibleMullQuestionList();
                // Each option starts with an empty question ID list. Hashtable.Add throws if two
                // options share a MullID.
                mull.MullOptionToQuestions = new Hashtable(mull.MullOptions.Count);
                foreach (MullOption option in mull.MullOptions)
                {
                    mull.MullOptionToQuestions.Add(option.MullID, new List<int>());
                }
                // Holds one prototype question per QuestionID. These prototypes never go into the
                // mull directly: each option link gets a clone.
                Dictionary<int, ExtensibleMullQuestion> oQuestionsForCloning = new Dictionary<int, ExtensibleMullQuestion>();
                strSQL = "SELECT MQ.QuestionID,MQ.Visible,MQ.DisplayName,MQ.QuestionType,MQ.ConvertUOM,MQ.CausesRedraw,MQ.CallQuestionChangeLogic,MQ.QuestionOrder,MQ.BackendName,MQ.IncludeInAttributeDisplay,MQ.DefaultAnswer";
                // Consistency columns are selected only from this schema version on, and
                // AllowDrawingPreview only from the later one. The reader loop tests the same
                // versions before reading each column.
                if (DatabaseSchemaVersion >= DBSchemaVersions.Version_3_03_01_13)
                {
                    strSQL += ",MQ.ConsistencyCheck,MQ.ConsistencyCheckLockedForExternal";
                }
                if (DatabaseSchemaVersion >= DBSchemaVersions.Version_4_12_4_40)
                {
                    strSQL += ",MQ.AllowDrawingPreview";
                }
                // The IN subquery returns each question once, even when several of this window
                // set's mulls share it.
                strSQL += " FROM MullQuestions MQ WHERE MQ.QuestionID IN (SELECT MQ2.QuestionID FROM ((MullQuestions MQ2 INNER JOIN MullsToMullQuestions MTMQ ON MQ2.QuestionID = MTMQ.QuestionID) INNER JOIN Mulls M ON M.MullID = MTMQ.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation)";
                using (IDbCommand oCommand = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(oCommand, PPlusConnection, WSID, type);
                    oCommand.CommandText = strSQL;
                    using (oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            ExtensibleMullQuestion question = new ExtensibleMullQuestion();
                            nQuestionID = Convert.ToInt32(oReader["QuestionID"]);
                            question.IntQuestionID = nQuestionID;
                            if (oReader["Visible"] != DBNull.Value)
                            {
                                question.Visible = Convert.ToBoolean(oReader["Visible"]);
                            }
                            // Translation is keyed by the question's own ID, so a question shared
                            // by several options gets the same translated name for each of them.
                            question.DisplayName = Translate(oReader["DisplayName"].ToString(), TranslationTables.ExtensibleMullQuestion, question.IntQuestionID.ToString(), "DisplayName", EnableTranslator, Translator);
                            if (oReader["BackendName"] != DBNull.Value)
                            {
                                question.BackendName = oReader["BackendName"].ToString();
                            }
                            else
                            {
                                // Falls back to the raw DisplayName column, not the translated
                                // text.
                                question.BackendName = oReader["DisplayName"].ToString();
                            }
                            if (oReader["ConvertUOM"] != DBNull.Value)
                            {
                                question.UOMConversion = Convert.ToBoolean(oReader["ConvertUOM"]);
                            }
                            if (oReader["CausesRedraw"] != DBNull.Value)
                            {
                                question.CausesRedraw = Convert.ToBoolean(oReader["CausesRedraw"]);
                            }
                            if (oReader["CallQuestionChangeLogic"] != DBNull.Value)
                            {
                                question.CallQuestionChangeLogic = Convert.ToBoolean(oReader["CallQuestionChangeLogic"]);
                            }
                            if (oReader["QuestionOrder"] != DBNull.Value)
                            {
                                question.QuestionOrder = Convert.ToInt32(oReader["QuestionOrder"]);
                            }
                            if (oReader["IncludeInAttributeDisplay"] != DBNull.Value)
                            {
                                question.IncludeInAttributeDisplay = Convert.ToBoolean(oReader["IncludeInAttributeDisplay"]);
                            }

                            if (DatabaseSchemaVersion >= DBSchemaVersions.Version_3_03_01_13)
                            {
                                if (oReader["ConsistencyCheck"] != DBNull.Value)
                                {
                                    question.CheckConsistency = Convert.ToBoolean(oReader["ConsistencyCheck"]);
                                }
                                if (oReader["ConsistencyCheckLockedForExternal"] != DBNull.Value)
                                {
                                    question.InconsistencyCheckLocked = Convert.ToBoolean(oReader["ConsistencyCheckLockedForExternal"]);
                                }
                            }

                            // A stored integer is cast to QuestionTypes as is. A null value leaves
                            // the property at its default.
                            if (oReader["QuestionType"] != DBNull.Value)
                            {
                                question.QuestionType = (QuestionTypes)Convert.ToInt32(oReader["QuestionType"]);
                            }
                            if (DatabaseSchemaVersion >= DBSchemaVersions.Version_4_12_4_40)
                            {
                                if (oReader["AllowDrawingPreview"] != DBNull.Value)
                                {
                                    question.AllowDrawingPreview = Convert.ToBoolean(oReader["AllowDrawingPreview"]);
                                }
                            }

                            // The same variable is reused for the question's result. It starts at
                            // Include so unchecked questions are included.
                            eMullOptionType = FilteringTypes.Include;
                            question.ActiveProductGroup = null;
                            if (bCheckExtensibleMullQuestionPG)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.ExtensibleMullQuestion_ProductGroups, question.IntQuestionID);
                                eMullOptionType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey, ClientID, BizSegmentCode, question);
                            }
                            // As with options, an active question rule check overwrites the
                            // product group result.
                            if (bCheckExtensibleMullQuestionRules)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.MullQuestion_CPFRules, null, null, question.IntQuestionID, null);
                                eMullOptionType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                            }
                            question.FilterType = eMullOptionType;

                            // A null DefaultAnswer becomes an empty string, so DefaultAnswer is
                            // never left null by this loader.
                            string sDefaultAnswer = "";
                            if (oReader["DefaultAnswer"] != DBNull.Value)
                            {
                                sDefaultAnswer = oReader["DefaultAnswer"].ToString();
                            }
                            question.DefaultAnswer = sDefaultAnswer;

                            // A repeated QuestionID would replace the earlier prototype.
                            oQuestionsForCloning[nQuestionID] = question;
                        }
                    }//dispose our reader
                }//dispose our command

                //Get MullOption-to-Question info
                strSQL = "SELECT MTMQ.MullID,MTMQ.QuestionID FROM ((MullQuestions MQ INNER JOIN MullsToMullQuestions MTMQ ON MQ.QuestionID = MTMQ.QuestionID) INNER JOIN Mulls M ON M.MullID = MTMQ.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation ORDER BY MQ.QuestionOrder";
                // Third query: option-to-question links, ordered by QuestionOrder. Each option's
                // question ID list and the combined question list are therefore built in that
                // order.
                using (IDbCommand oCommand = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(oCommand, PPlusConnection, WSID, type);
                    oCommand.CommandText = strSQL;
                    using (oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            nMullID = Convert.ToInt32(oReader["MullID"]);
                            nQuestionID = Convert.ToInt32(oReader["QuestionID"]);
                            // A link is used only when both its option and its question prototype
                            // were loaded. Other rows are ignored.
                            if (oMullOptions.ContainsKey(nMullID) && oQuestionsForCloning.ContainsKey(nQuestionID))
                            {
                                // Each link gets its own clone, so answers and filter types set
                                // later for one option do not show up on another option that
                                // shares the question.
                                ExtensibleMullQuestion question = (ExtensibleMullQuestion)oQuestionsForCloning[nQuestionID].Clone();
                                question.MullOptionID = nMullID;
                                ((List<int>)mull.MullOptionToQuestions[nMullID]).Add(nQuestionID);
                                // oQuestions collects every clone from every option. It becomes
                                // mull.Questions at the end.
                                oQuestions.Add(question);
                                Dictionary<int, ExtensibleMullQuestion> htQuestionsForOption;
                                // Creates the option's inner dictionary the first time that option
                                // has a linked question.
                                if (oMullQuestions.ContainsKey(nMullID))
                                {
                                    htQuestionsForOption = oMullQuestions[nMullID];
                                }
                                else
                                {
                                    htQuestionsForOption = new Dictionary<int, ExtensibleMullQuestion>();
                                    oMullQuestions[nMullID] = htQuestionsForOption;
                                }
                                htQuestionsForOption[nQuestionID] = question;
                            }
                        }
                    }//dispose our reader
                }//dispose our command

                // Get answers associated with MullOptions and Questions
                Dictionary<int, ExtensibleMullAnswer> oTempAnswers = new Dictionary<int, ExtensibleMullAnswer>();
                // Fourth query: one prototype answer per AnswerID used by this window set's mulls.
                // Link rows are read later to attach copies to questions.
                strSQL = "SELECT MA.AnswerID,MA.Visible,MA.DisplayName,MA.BackendName,MA.StringValue,MA.FloatValue,MA.AnswerOrder,MA.HelpImage,MA.HelpDescription,MA.CustomReportValue FROM MullAnswers MA WHERE MA.AnswerID IN (SELECT MA2.AnswerID FROM ((MullAnswers MA2 INNER JOIN MullQuestionsToMullAnswers MQTMA ON MA2.AnswerID = MQTMA.AnswerID) INNER JOIN Mulls M ON M.MullID = MQTMA.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation)";
                using (IDbCommand oCommand = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(oCommand, PPlusConnection, WSID, type);
                    oCommand.CommandText = strSQL;
                    using (oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            ExtensibleMullAnswer ans = new ExtensibleMullAnswer();
                            // Columns are read by position, not by name. nCol must therefore
                            // follow the SELECT list exactly, and adding or reordering a column in
                            // the query means changing these reads in the same order.
                            int nCol = 0; //used to increment each time we read a field
                            //MA.AnswerID
                            nAnswerID = Convert.ToInt32(oReader[nCol++]);
                            ans.IntID = nAnswerID;
                            //MA.Visible
                            object oValue = oReader[nCol++];
                            if (oValue != DBNull.Value)
                            {
                                ans.Visible = Convert.ToBoolean(oValue);
                            }
                            //MA.DisplayName
                            string sTestValue = oReader[nCol++].ToString();
                            // sTestValue keeps the untranslated text for the BackendName fallback
                            // below.
                            ans.DisplayName = Translate(sTestValue, TranslationTables.ExtensibleMullAnswer, ans.IntID.ToString(), "DisplayName", EnableTranslator, Translator);
                            //MA.BackendName
                            oValue = oReader[nCol++];
                            if (oValue == DBNull.Value)
                            {
                                ans.BackendName = sTestValue; //if backend name is not set, use the untranslated display name
                            }
                            else
                            {
                                ans.BackendName = Convert.ToString(oValue);
                            }
                            //MA.StringValue
                            oValue = oReader[nCol++];
                            // A null StringValue goes into Translate as null. The property is set
                            // only when the result is not null, so a missing value leaves the
                            // answer's default in place.
                            string sStringValue = oValue != DBNull.Value ? oValue.ToString() : null;
                            sStringValue = Translate(sStringValue, TranslationTables.ExtensibleMullAnswer, ans.IntID.ToString(), "StringValue", EnableTranslator, Translator);
                            if (sStringValue != null)
                            {
                                ans.StringValue = sStringValue;
                            }
                            //MA.FloatValue
                            oValue = oReader[nCol++];
                            if (oValue != DBNull.Value)
                            {
                                ans.FloatValue = Convert.ToSingle(oValue);
                            }
                            //MA.AnswerOrder
                            oValue = oReader[nCol++];
                            if (oValue != DBNull.Value)
                            {
                                ans.Order = Convert.ToInt32(oValue);
                            }
                            //MA.HelpImage
                            oValue = oReader[nCol++];
                            if (oValue != DBNull.Value)
                            {
                                ans.HelpImage = Convert.ToString(oValue);
                            }
                            //MA.HelpDescription
                            oValue = oReader[nCol++];
                            if (oValue != DBNull.Value)
                            {
                                ans.HelpDescription = Translate(oValue.ToString(), TranslationTables.ExtensibleMullAnswer, nAnswerID.ToString(), "HelpDescription", EnableTranslator, Translator);
                            }
                            //MA.CustomReportValue
                            oValue = oReader[nCol++];
                            if (oValue != DBNull.Value)
                            {
                                ans.CustomReportValue = Convert.ToString(oValue);
                            }
                            // Answers get only their product group result here. Answer rules are
                            // keyed by question as well, so they are applied per link in the next
                            // query.
                            eMullOptionType = FilteringTypes.Include;
                            ans.ActiveProductGroup = null;
                            if (bCheckExtensibleMullAnswerPG)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.ExtensibleMullAnswer_ProductGroups, ans.IntID);
                                eMullOptionType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey, ClientID, BizSegmentCode, ans);
                            }
                            ans.FilterType = eMullOptionType;
                            // A repeated AnswerID would replace the earlier prototype.
                            oTempAnswers[nAnswerID] = ans;
                        }
                    }//dispose our reader
                }//dispose our command

                // Fifth query: question-to-answer links for each mull, ordered by AnswerOrder, so
                // each question clone receives its answers in that order.
                strSQL = "SELECT MQTMA.MullID, MQTMA.QuestionID, MQTMA.AnswerID FROM ((MullAnswers MA INNER JOIN MullQuestionsToMullAnswers MQTMA ON MA.AnswerID = MQTMA.AnswerID) INNER JOIN Mulls M ON M.MullID = MQTMA.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation ORDER BY MA.AnswerOrder";
                using (IDbCommand oCommand = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(oCommand, PPlusConnection, WSID, type);
                    oCommand.CommandText = strSQL;
                    using (oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            nMullID = Convert.ToInt32(oReader["MullID"]);
                            nQuestionID = Convert.ToInt32(oReader["QuestionID"]);
                            nAnswerID = Convert.ToInt32(oReader["AnswerID"]);
                            // All five lookups must succeed: the option, the question prototype,
                            // the answer prototype, and the option's own clone of that question.
                            // Otherwise the row is skipped.
                            if (oMullOptions.ContainsKey(nMullID) && oQuestionsForCloning.ContainsKey(nQuestionID) && oTempAnswers.ContainsKey(nAnswerID) && oMullQuestions.ContainsKey(nMullID) && oMullQuestions[nMullID].ContainsKey(nQuestionID))
                            {
                                // The answer is cloned, so each option's question owns separate
                                // answer objects.
                                oMullQuestions[nMullID][nQuestionID].Answers.Add(oTempAnswers[nAnswerID].Clone());
                                // Answer rules run only for questions that are Include or
                                // InProductGroupExcluded. Answers under other questions keep their
                                // product group result.
                                if ((oMullQuestions[nMullID][nQuestionID].FilterType == FilteringTypes.Include || oMullQuestions[nMullID][nQuestionID].FilterType == FilteringTypes.InProductGroupExcluded) && bCheckExtensibleMullAnswerRules)
                                {
                                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.MullAnswer_CPFRules, null, null, nQuestionID, nAnswerID);
                                    // The rule result is written onto the clone that was just
                                    // added, which is found by its AnswerID in the question's
                                    // answer list.
                                    oMullQuestions[nMullID][nQuestionID].Answers.AnswerWithID(nAnswerID).FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                                }
                            }
                        }
                    }//dispose our reader
                }

                //Get MullValues using cloned Mull options
                strSQL = "SELECT MTMV.MullID,MTMV.MullValueID FROM (MullsToMullValues MTMV INNER JOIN Mulls M ON M.MullID = MTMV.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation";
                // Last query: value GUIDs for each mull. The joins match the first query's, so
                // every MullID read here should already be in oMullOptions.
                using (IDbCommand oCommand = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(oCommand, PPlusConnection, WSID, type);
                    oCommand.CommandText = strSQL;
                    using (oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            nMullID = Convert.ToInt32(oReader["MullID"]);
                            // The indexer throws KeyNotFoundException if an ID is missing. The
                            // GUID is parsed from the column's text, so a value not in GUID form
                            // throws when parsed.
                            oMullOptions[nMullID].MullValueIDs.Add(new Guid(oReader["MullValueID"].ToString()));
                        }
                    }//dispose our reader
                }//dispose our command

                // Defaults are set only after all answers are attached, because each question's
                // answer list is complete only at this point.
                foreach (ExtensibleMullQuestion eq in oQuestions)
                {
                    eq.SetDefaultAnswer();
                }

                //add all MullOption questions to our mull
                mull.Questions = oQuestions;
            }
        }

        /// <summary>
        /// Translates a string using our strings table.  
        /// </summary>
        /// <param name="sDefault">The string to be translated</param>
        /// <param name="oCurrentTable">The table the string comes from</param>
        /// <param name="sKeyColumnValue">The ID of the item in the table that contains the string to be translated</param>
        /// <param name="sColumnToTranslate">The column that contains the string to be translated</param>
        /// <returns>Returns the translated string (if one exists), or the original string passed into the method if there is no translation.</returns>
        internal static string Translate(string sDefault, TranslationTables oCurrentTable, string sKeyColumnValue, string sColumnToTranslate, bool EnableTranslator, Translator Translator)
        {
            // With the translator off, the input is returned unchanged, including null.
            string sReturnValue = sDefault;
            if (EnableTranslator)
            {
                // With the translator on, the result is whatever Translator.Translate returns for
                // this table, key and column. That includes null input, which the StringValue read
                // can pass in.
                sReturnValue = Translator.Translate(sDefault, oCurrentTable, sKeyColumnValue, sColumnToTranslate);
            }
            return sReturnValue;
        }

    }
}
