/*
 * Fills a Mull's horizontal or vertical options for one window set by running six queries in a
 * fixed order: mulls, questions, mull-to-question links, answers, question-to-answer links, and
 * mull value IDs. Every query filters on the same @WSID and @Orientation and runs on its own
 * command from the shared connection. Each mull, question and answer gets a FilterType from
 * product-group lookups and centralized product filter rules, and its display texts go through
 * Translate. The results are joined through dictionaries keyed by ID, and one ProductGroupKey
 * object is overwritten before each filter lookup. Questions get their default answers only after
 * all answers are attached.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region COMMENTtoLoadMullOptionsWithExtensibility

        /// <summary>
        /// Writes mull.MullOptions every time, even as an empty list when no mulls match. It sets
        /// MullOptionToQuestions and Questions only when at least one option was loaded. When
        /// EnableTranslator is true, Translator must be non-null, because Translate calls it
        /// directly. oProductGroupKey is reused as scratch state: each filter lookup first calls
        /// SetData on it and then reads it at once.
        /// </summary>
        internal static void LoadExtensibleMullOptions(Mull mull, int WSID, MullOrientations type,
            bool bUseProductGroups, ProductGroupKey oProductGroupKey,
            IDbConnection PPlusConnection,
            LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes,
            DBSchemaVersions DatabaseSchemaVersion,
            Guid ClientID, string BizSegmentCode,
            clsProductGroupsHelper ProductGroupHelper,
            Hashtable ProductGroupHashtable,
            bool EnableTranslator,
            Translator Translator,
            CentralizedProductFilterRuleSet cpfRuleSets)
        {
            // The same sSQL and dbReader variables are reused by all six query blocks in turn.
            string sSQL;
            IDataReader dbReader = null;

            // Collects the options in the order the first query returns them; this list becomes
            // mull.MullOptions.
            List<MullOption> _lstMullOptions = new List<MullOption>();
            MullOption MullOpt = null;

            int iMullID;

            // Maps MullID to its loaded MullOption. The link passes use it to skip rows for mulls
            // that were not loaded, and the mull-value pass uses it to find the option to append
            // to.
            Dictionary<int, MullOption> dictInternal
                = new Dictionary<int, MullOption>();

            // Maps MullID to QuestionID to that mull's own copy of the question, so the
            // answer-link pass can attach answers to the right copy.
            Dictionary<int, Dictionary<int, ExtensibleMullQuestion>> dictMullIDToQuestionIDToQ
                = new Dictionary<int, Dictionary<int, ExtensibleMullQuestion>>();

            // All four product-group flags are false when bUseProductGroups is false, so no
            // ProductGroupHelper lookups happen at all.
            bool bByMullID
                = bUseProductGroups &&
                  LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.
                                                                                      LinkedObjectForProductGroupMullByMullID,
                                                                                  UsedProductGroupObjectFilterTypes);

            // This flag is checked only when the by-MullID lookup left the option at Show (see
            // below).
            bool bByWSIDMullID
                = bUseProductGroups &&
                  LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.
                                                                                      LinkedObjectForProductGroupMullByWindowSetIDMullID,
                                                                                  UsedProductGroupObjectFilterTypes);
            bool bByMullQuestion
                = bUseProductGroups &&
                  LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.
                                                                                      LinkedObjectForProductGroupMullQuestionByQuestionID,
                                                                                  UsedProductGroupObjectFilterTypes);
            bool bByMullValue
                = bUseProductGroups &&
                  LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.
                                                                                      LinkedObjectForProductGroupMullValueByAnswerID,
                                                                                  UsedProductGroupObjectFilterTypes);

            // Centralized rule flags for mulls depend on orientation. Horizontal uses the H flag
            // types, and any other MullOrientations value uses the V flag types. Each flag is
            // false when cpfRuleSets is null or empty.
            bool cpfByMullID = false;
            bool cpfByMullOptionID = false;

            if (type == MullOrientations.Horizontal)
            {
                cpfByMullID = (cpfRuleSets != null)
                            && cpfRuleSets.Count > 0
                            && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LinkedObjectForProductGroupHMullByProductFilterRule, cpfRuleSets.UsedFilterTypes);

                cpfByMullOptionID = (cpfRuleSets != null)
                                  && cpfRuleSets.Count > 0
                                  && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LinkedObjectForProductGroupHMullByProductFilterRuleIsMullID, cpfRuleSets.UsedFilterTypes);
            }
            else
            {
                cpfByMullID = (cpfRuleSets != null)
                            && cpfRuleSets.Count > 0
                            && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LinkedObjectForProductGroupVMullByProductFilterRule, cpfRuleSets.UsedFilterTypes);

                cpfByMullOptionID = (cpfRuleSets != null)
                                  && cpfRuleSets.Count > 0
                                  && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LinkedObjectForProductGroupVMullByProductFilterRuleIsMullID, cpfRuleSets.UsedFilterTypes);
            }

            // The question and answer rule flags do not depend on orientation.
            bool cpfByQuestionID = (cpfRuleSets != null)
                                && cpfRuleSets.Count > 0
                                && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LinkedObjectForProductGroupMullQuestionByQuestionID, cpfRuleSets.UsedFilterTypes);

            bool cpfByAnswerID = (cpfRuleSets != null)
                                && cpfRuleSets.Count > 0
                                && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LinkedObjectForProductGroupMullMullValueByProductFilterRule, cpfRuleSets.UsedFilterTypes);

            // BuildProductFilterRulesHash runs only if at least one centralized rule check will be
            // used. It takes the key by ref, so every later SetData call works on whatever key
            // object it leaves behind.
            if (cpfByMullID || cpfByMullOptionID || cpfByQuestionID || cpfByAnswerID)
            {
                BuildProductFilterRulesHash(cpfRuleSets, ref oProductGroupKey);
            }


            using (IDbCommand cmd = PPlusConnection.CreateCommand())
            {
                // Every query below references @WSID and @Orientation, so each new command goes
                // through SetupCommandForExtensibleMullOptions before it runs.
                SetupCommandForExtensibleMullOptions(cmd, PPlusConnection, WSID, type);

                sSQL = @"SELECT M.MullID,M.Visible,M.DisplayName,M.BackendName ";

                // HelpImage and HelpDescription are selected only from schema V48_14_120 on. The
                // reading code below checks the same version, so it never asks the reader for a
                // column that was not selected.
                if (DatabaseSchemaVersion >= DBSchemaVersions.V48_14_120)
                    sSQL += @",M.HelpImage,M.HelpDescription ";

                sSQL += @"FROM Mulls M INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation";

                cmd.CommandText = sSQL;

                // The using statement assigns the outer dbReader, so the variable still refers to
                // this disposed reader after the block ends.
                using (dbReader = cmd.ExecuteReader())
                {
                    while (dbReader.Read())
                    {
                        MullOpt = new MullOption();

                        iMullID = Convert.ToInt32(dbReader["MullID"]);

                        MullOpt.MullID = iMullID;

                        if (dbReader["Visible"] != DBNull.Value)
                            MullOpt.Visible = Convert.ToBoolean(dbReader["Visible"]);

                        // The translation is keyed by table Mulls, the MullID as text and column
                        // "DisplayName". With the translator off, the raw database text is kept.
                        MullOpt.DisplayName
                            = DataAccessStatic.Translate(dbReader["DisplayName"].ToString(), TranslationTables.Mulls, MullOpt.MullID.ToString(),
                                        "DisplayName", EnableTranslator, Translator);

                        // When BackendName is NULL, it falls back to the already translated
                        // DisplayName. Questions and answers fall back to the untranslated text
                        // instead.
                        if (dbReader["BackendName"] != DBNull.Value)
                        {
                            MullOpt.BackendName = dbReader["BackendName"].ToString();
                        }
                        else
                            MullOpt.BackendName = MullOpt.DisplayName;

                        MullOpt.Orientation = type;

                        // The filter starts at Show, and each enabled check below may overwrite
                        // it.
                        FilteringTypes FilterType = FilteringTypes.Show;

                        MullOpt.ActiveProductGroup = (clsProductGroup)null;

                        // Before each lookup, SetData loads the shared key with the link type and
                        // the IDs it needs.
                        if (bByMullID)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupMullByMullID,
                                                     MullOpt.MullID);

                            FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey,
                                                                                ClientID, BizSegmentCode, MullOpt);
                        }
                        // The window-set-specific lookup runs only if the by-MullID lookup left
                        // Show. For example, if that lookup returned a value other than Show, this
                        // step is skipped and that value stands unless a rule check below changes
                        // it.
                        if (bByWSIDMullID && FilterType == FilteringTypes.Show)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.
                                                     LinkedObjectForProductGroupMullByWindowSetIDMullID, WSID,
                                                     MullOpt.MullID);
                            FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey,
                                                                                ClientID, BizSegmentCode, MullOpt);
                        }

                        // When enabled, the centralized rule result replaces whatever the
                        // product-group checks produced, without looking at the current value. The
                        // key carries only the H or V link type, with no ID.
                        if (cpfByMullID)
                        {
                            if (type == MullOrientations.Horizontal)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupHMullByProductFilterRule);
                            }
                            else
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupVMullByProductFilterRule);
                            }

                            FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                        }

                        // The per-MullID rule check runs only while the option is still visible,
                        // meaning Show or HardwareSpecificShow. It passes MullID in the fifth
                        // SetData argument and again overwrites FilterType.
                        if ((FilterType == FilteringTypes.Show || FilterType == FilteringTypes.HardwareSpecificShow) && cpfByMullOptionID)
                        {
                            if (type == MullOrientations.Horizontal)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupHMullByProductFilterRuleIsMullID, null, null, null, MullOpt.MullID);
                            }
                            else
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupVMullByProductFilterRuleIsMullID, null, null, null, MullOpt.MullID);
                            }

                            FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                        }

                        MullOpt.FilterType = FilterType;

                        // This must match the version check on the SELECT above, or the reader
                        // would be asked for columns that are not in the result.
                        if (DatabaseSchemaVersion >= DBSchemaVersions.V48_14_120)
                        {
                            if (dbReader["HelpImage"] != DBNull.Value)
                                MullOpt.HelpImage = Convert.ToString(dbReader["HelpImage"]);

                            if (dbReader["HelpDescription"] != DBNull.Value)
                                MullOpt.HelpDescription = DataAccessStatic.Translate(dbReader["HelpDescription"].ToString(), TranslationTables.Mulls, iMullID.ToString(),
                                                                    "HelpDescription", EnableTranslator, Translator);
                        }


                        // MullValueIDs is created before the last query fills it. The mull-value
                        // pass appends to this list through dictInternal without creating it
                        // first. The same object sits in both the list and the dictionary. If a
                        // MullID repeats, the dictionary keeps the later object, but both are
                        // added to the list.
                        _lstMullOptions.Add(MullOpt);
                        MullOpt.MullValueIDs = new List<Guid>();
                        dictInternal[iMullID] = MullOpt;
                    }

                    dbReader.Dispose();
                }
            }
            /////////////////////////////////////////////////
            mull.MullOptions = _lstMullOptions;
            /////////////////////////////////////////////////
            if (mull.MullOptions != null && mull.MullOptions.Count > 0)
            {
                // Collects one question object per mull-question link row, in QuestionOrder. It
                // becomes mull.Questions at the end.
                ExtensibleMullQuestionList questions_hash = new ExtensibleMullQuestionList();

                // Each loaded MullID starts with an empty list of question IDs, so the link pass
                // can cast and append without checking first. A repeated MullID in MullOptions
                // would make Hashtable.Add throw.
                mull.MullOptionToQuestions = new Hashtable(mull.MullOptions.Count);
                foreach (MullOption _MullOption in mull.MullOptions)
                {
                    mull.MullOptionToQuestions.Add(_MullOption.MullID, new List<int>());
                }

                //////////////////
                // Get Questions
                //////////////////

                Dictionary<int, ExtensibleMullQuestion> dictQuestions = new Dictionary<int, ExtensibleMullQuestion>();

                // Selects each question linked to any matching mull only once, through the IN
                // subquery. The link pass below then copies each question out per mull.
                sSQL = @"SELECT " +
                           "MQ.QuestionID," +
                           "MQ.Visible," +
                           "MQ.DisplayName," +
                           "MQ.QuestionType," +
                           "MQ.ConvertUOM," +
                           "MQ.CausesRedraw," +
                           "MQ.CallQuestionChangeLogic," +
                           "MQ.QuestionOrder," +
                           "MQ.BackendName," +
                           "MQ.IncludeInAttributeDisplay," +
                           "MQ.DefaultAnswer";

                // ConsistencyCheck columns are added only from V33_15_100 on, and
                // AllowDrawingPreview only from V66_15_270 on. The reads below are guarded by the
                // same checks.
                if (DatabaseSchemaVersion >= DBSchemaVersions.V33_15_100)
                    sSQL += ",MQ.ConsistencyCheck,MQ.ConsistencyCheckLockedForExternal";

                if (DatabaseSchemaVersion >= DBSchemaVersions.V66_15_270)
                    sSQL += ",MQ.AllowDrawingPreview";

                sSQL += " FROM MullQuestions MQ WHERE MQ.QuestionID IN (" +
                                        "SELECT MQ2.QuestionID FROM ((MullQuestions MQ2 INNER JOIN MullsToMullQuestions MTMQ ON MQ2.QuestionID = MTMQ.QuestionID) " +
                                        "INNER JOIN Mulls M ON M.MullID = MTMQ.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation)";
                using (IDbCommand cmd = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(cmd, PPlusConnection, WSID, type);

                    cmd.CommandText = sSQL;
                    using (dbReader = cmd.ExecuteReader())
                    {
                        while (dbReader.Read())
                        {
                            ExtensibleMullQuestion _Question = new ExtensibleMullQuestion();

                            // iMullID is reused here to hold the QuestionID. In this loop,
                            // dictQuestions is keyed by question ID.
                            iMullID = Convert.ToInt32(dbReader["QuestionID"]);
                            _Question.IntQuestionID = iMullID;


                            if (dbReader["Visible"] != DBNull.Value)
                                _Question.Visible = Convert.ToBoolean(dbReader["Visible"]);

                            _Question.DisplayName
                                = DataAccessStatic.Translate(dbReader["DisplayName"].ToString(), TranslationTables.MullQuestions,
                                            _Question.IntQuestionID.ToString(),
                                            "DisplayName", EnableTranslator, Translator);
                            // When BackendName is NULL, it falls back to the raw DisplayName
                            // column, not the translated DisplayName.
                            if (dbReader["BackendName"] != DBNull.Value)
                                _Question.BackendName = dbReader["BackendName"].ToString();
                            else
                                _Question.BackendName = dbReader["DisplayName"].ToString();
                            if (dbReader["ConvertUOM"] != DBNull.Value)
                                _Question.UOMConversion = Convert.ToBoolean(dbReader["ConvertUOM"]);

                            if (dbReader["CausesRedraw"] != DBNull.Value)
                                _Question.CausesRedraw = Convert.ToBoolean(dbReader["CausesRedraw"]);

                            if (dbReader["CallQuestionChangeLogic"] != DBNull.Value)
                                _Question.CallQuestionChangeLogic = Convert.ToBoolean(dbReader["CallQuestionChangeLogic"]);

                            if (dbReader["QuestionOrder"] != DBNull.Value)
                                _Question.QuestionOrder = Convert.ToInt32(dbReader["QuestionOrder"]);

                            if (dbReader["IncludeInAttributeDisplay"] != DBNull.Value)
                                _Question.IncludeInAttributeDisplay = Convert.ToBoolean(dbReader["IncludeInAttributeDisplay"]);

                            if (DatabaseSchemaVersion >= DBSchemaVersions.V33_15_100)
                            {
                                if (dbReader["ConsistencyCheck"] != DBNull.Value)
                                    _Question.CheckConsistency = Convert.ToBoolean(dbReader["ConsistencyCheck"]);

                                if (dbReader["ConsistencyCheckLockedForExternal"] != DBNull.Value)
                                    _Question.InconsistencyCheckLocked = Convert.ToBoolean(dbReader["ConsistencyCheckLockedForExternal"]);
                            }

                            // The stored integer is cast straight to QuestionTypes. A value that
                            // no member defines still converts without an error.
                            if (dbReader["QuestionType"] != DBNull.Value)
                                _Question.QuestionType = (QuestionTypes)Convert.ToInt32(dbReader["QuestionType"]);

                            if (DatabaseSchemaVersion >= DBSchemaVersions.V66_15_270)
                            {
                                if (dbReader["AllowDrawingPreview"] != DBNull.Value)
                                    _Question.AllowDrawingPreview = Convert.ToBoolean(dbReader["AllowDrawingPreview"]);
                            }


                            // Product-group filtering by QuestionID comes first. When the
                            // centralized question rule is enabled, it then replaces that result
                            // without looking at it. The QuestionID goes in the fourth SetData
                            // argument there.
                            FilteringTypes FilterType = FilteringTypes.Show;

                            _Question.ActiveProductGroup = (clsProductGroup)null;

                            if (bByMullQuestion)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupMullQuestionByQuestionID,
                                                         _Question.IntQuestionID);
                                FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey,
                                                                                    ClientID, BizSegmentCode, _Question);
                            }

                            if (cpfByQuestionID)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupMullQuestionByQuestionID,
                                                         null, null, _Question.IntQuestionID);
                                FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                            }

                            _Question.FilterType = FilterType;

                            // A NULL DefaultAnswer becomes an empty string. SetDefaultAnswer is
                            // applied to it only after the answers are attached.
                            string sDefaultAnswer = "";

                            if (dbReader["DefaultAnswer"] != DBNull.Value)
                            {
                                sDefaultAnswer = dbReader["DefaultAnswer"].ToString();
                            }

                            _Question.DefaultAnswer = sDefaultAnswer;

                            // These stored questions are templates. The link pass attaches a
                            // Clone() of each to a mull, and the template itself is never added to
                            // the mull.
                            dictQuestions[iMullID] = _Question;
                        }
                        dbReader.Dispose();
                    }
                }
                //////////////////////////////////////////////
                // Get link between mull option and question
                //////////////////////////////////////////////

                sSQL =
                    @"SELECT MTMQ.MullID,MTMQ.QuestionID FROM ((MullQuestions MQ INNER JOIN MullsToMullQuestions MTMQ ON MQ.QuestionID = MTMQ.QuestionID) " +
                    "INNER JOIN Mulls M ON M.MullID = MTMQ.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation " +
                    "ORDER BY MQ.QuestionOrder";

                // Link rows come back ordered by MQ.QuestionOrder. So both each option's
                // question-ID list and questions_hash are filled in question order.
                using (IDbCommand cmd = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(cmd, PPlusConnection, WSID, type);
                    cmd.CommandText = sSQL;
                    using (dbReader = cmd.ExecuteReader())
                    {

                        while (dbReader.Read())
                        {
                            iMullID = Convert.ToInt32(dbReader["MullID"]);
                            int iQuestionID = Convert.ToInt32(dbReader["QuestionID"]);

                            // A row is used only if both its mull and its question were loaded.
                            // Other rows are ignored.
                            if (dictInternal.ContainsKey(iMullID) && dictQuestions.ContainsKey(iQuestionID))
                            {
                                // Each link row works on the result of Clone(), not on the stored
                                // template, and sets MullOptionID on that result. This way a
                                // question shared by two mulls is stored once for each mull. If
                                // the same mull-question pair appears twice, both copies go into
                                // questions_hash and the ID is listed twice. The nested dictionary
                                // keeps the later copy.
                                ExtensibleMullQuestion _Question = (ExtensibleMullQuestion)dictQuestions[iQuestionID].Clone();
            
                                _Question.MullOptionID = iMullID;
                                ((List<int>)mull.MullOptionToQuestions[iMullID]).Add(iQuestionID);									// add question to option map

                                questions_hash.Add(_Question);

                                // Creates the inner question dictionary for a mull the first time
                                // one of its questions is linked.
                                Dictionary<int, ExtensibleMullQuestion> dictQIDToQ;
                                if (dictMullIDToQuestionIDToQ.ContainsKey(iMullID))
                                {
                                    dictQIDToQ = dictMullIDToQuestionIDToQ[iMullID];
                                }
                                else
                                {
                                    dictQIDToQ = new Dictionary<int, ExtensibleMullQuestion>();
                                    dictMullIDToQuestionIDToQ[iMullID] = dictQIDToQ;
                                }
                                dictQIDToQ[iQuestionID] = _Question;
                            }
                        }
                        dbReader.Dispose();
                    }
                }
                ////////////////
                // Get Answers
                ////////////////

                Dictionary<int, ExtensibleMullAnswer> dictAnswers = new Dictionary<int, ExtensibleMullAnswer>();

                // This reader is read by column position, not by name. The SELECT column order
                // must match the iRow sequence below: AnswerID, Visible, DisplayName, BackendName,
                // StringValue, FloatValue, AnswerOrder, HelpImage, HelpDescription,
                // CustomReportValue.
                sSQL =
                    @"SELECT MA.AnswerID,MA.Visible,MA.DisplayName,MA.BackendName,MA.StringValue,MA.FloatValue,MA.AnswerOrder,MA.HelpImage,MA.HelpDescription,MA.CustomReportValue FROM MullAnswers MA WHERE MA.AnswerID IN (" +
                    "SELECT MA2.AnswerID FROM ((MullAnswers MA2 INNER JOIN " +
                    "MullQuestionsToMullAnswers MQTMA ON MA2.AnswerID = MQTMA.AnswerID) " +
                    "INNER JOIN Mulls M ON M.MullID = MQTMA.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation)";
                using (IDbCommand cmd = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(cmd, PPlusConnection, WSID, type);
                    cmd.CommandText = sSQL;

                    using (dbReader = cmd.ExecuteReader())
                    {

                        while (dbReader.Read())
                        {
                            ExtensibleMullAnswer _Answer = new ExtensibleMullAnswer();

                            // iRow moves forward after each read, so adding, removing or
                            // reordering a column in the SELECT shifts every read after it.
                            int iRow = 0;

                            iMullID = Convert.ToInt32(dbReader[iRow++]);
                            _Answer.IntID = iMullID;

                            object oData = dbReader[iRow++];
                            if (oData != DBNull.Value)
                                _Answer.Visible = Convert.ToBoolean(oData);

                            // The raw DisplayName text is kept in sAnswer and reused as the
                            // BackendName fallback when BackendName is NULL.
                            string sAnswer = dbReader[iRow++].ToString();

                            _Answer.DisplayName
                                = DataAccessStatic.Translate(sAnswer, TranslationTables.MullAnswers, _Answer.IntID.ToString(),
                                            "DisplayName", EnableTranslator, Translator);

                            oData = dbReader[iRow++];
                            _Answer.BackendName = oData == DBNull.Value ? sAnswer : Convert.ToString(oData);

                            // A NULL StringValue is passed to Translate as null. With the
                            // translator off, null comes back, and the check below leaves
                            // StringValue at whatever ExtensibleMullAnswer starts it with.
                            oData = dbReader[iRow++];
                            string sTranslatedAnswer = oData != DBNull.Value ? oData.ToString() : null;
                            sTranslatedAnswer = DataAccessStatic.Translate(sTranslatedAnswer, TranslationTables.MullAnswers, _Answer.IntID.ToString(),
                                                        "StringValue", EnableTranslator, Translator);

                            if (sTranslatedAnswer != null)
                                _Answer.StringValue = sTranslatedAnswer;

                            oData = dbReader[iRow++];
                            if (oData != DBNull.Value)
                                _Answer.FloatValue = Convert.ToSingle(oData);

                            oData = dbReader[iRow++];
                            if (oData != DBNull.Value)
                                _Answer.Order = Convert.ToInt32(oData);

                            oData = dbReader[iRow++];
                            if (oData != DBNull.Value)
                                _Answer.HelpImage = Convert.ToString(oData);

                            // iMullID holds the AnswerID in this loop, so the help text
                            // translation is keyed by the answer's ID.
                            oData = dbReader[iRow++];
                            if (oData != DBNull.Value)
                                _Answer.HelpDescription = DataAccessStatic.Translate(oData.ToString(), TranslationTables.MullAnswers, iMullID.ToString(),
                                                                     "HelpDescription", EnableTranslator, Translator);

                            oData = dbReader[iRow++];
                            if (oData != DBNull.Value)
                                _Answer.CustomReportValue = Convert.ToString(oData);

                            // Answers get only the product-group filter here. The centralized
                            // answer rule is applied later, per question, in the link pass.
                            FilteringTypes FilterType = FilteringTypes.Show;

                            _Answer.ActiveProductGroup = (clsProductGroup)null;

                            if (bByMullValue)
                            {
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.
                                                         LinkedObjectForProductGroupMullValueByAnswerID,
                                                         _Answer.IntID);
                                FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroupHashtable, oProductGroupKey,
                                                                                    ClientID, BizSegmentCode, _Answer);
                            }
                            _Answer.FilterType = FilterType;
                            // Stored answers are templates keyed by AnswerID. The link pass
                            // attaches a Clone() of each one to the right question copy.
                            dictAnswers[iMullID] = _Answer;
                        }
                        dbReader.Dispose();
                    }
                }

                // Rows are ordered by MA.AnswerOrder, so each question's Answers list is filled in
                // answer order.
                sSQL =
                    @"SELECT MQTMA.MullID, MQTMA.QuestionID, MQTMA.AnswerID FROM ((MullAnswers MA INNER JOIN " +
                    "MullQuestionsToMullAnswers MQTMA ON MA.AnswerID = MQTMA.AnswerID) " +
                    "INNER JOIN Mulls M ON M.MullID = MQTMA.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation ORDER BY MA.AnswerOrder";

                using (IDbCommand cmd = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(cmd, PPlusConnection, WSID, type);
                    cmd.CommandText = sSQL;

                    using (dbReader = cmd.ExecuteReader())
                    {
                        while (dbReader.Read())
                        {
                            iMullID = Convert.ToInt32(dbReader["MullID"]);
                            int iQuestionID = Convert.ToInt32(dbReader["QuestionID"]);
                            int iAnswerID = Convert.ToInt32(dbReader["AnswerID"]);
                            // An answer is attached only if its mull, question and answer were all
                            // loaded. The question must also have been linked to that same mull in
                            // the earlier pass. Otherwise the row is skipped.
                            if (dictInternal.ContainsKey(iMullID) &&
                                dictQuestions.ContainsKey(iQuestionID) &&
                                dictAnswers.ContainsKey(iAnswerID) &&
                                dictMullIDToQuestionIDToQ.ContainsKey(iMullID) &&
                                dictMullIDToQuestionIDToQ[iMullID].ContainsKey(iQuestionID))
                            {
                                // add answer to option-question map
                                dictMullIDToQuestionIDToQ[iMullID][iQuestionID].Answers.Add(dictAnswers[iAnswerID].Clone());

                                // The centralized answer rule runs only while the parent question
                                // is Show or HardwareSpecificShow. The key carries the QuestionID
                                // and AnswerID, and the result overwrites the product-group
                                // FilterType that was copied from the answer template.
                                if ((dictMullIDToQuestionIDToQ[iMullID][iQuestionID].FilterType == FilteringTypes.Show || dictMullIDToQuestionIDToQ[iMullID][iQuestionID].FilterType == FilteringTypes.HardwareSpecificShow) && cpfByAnswerID)
                                {
                                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectForProductGroupMullMullValueByProductFilterRule, null, null, iQuestionID, iAnswerID);
                                    dictMullIDToQuestionIDToQ[iMullID][iQuestionID].Answers.AnswerWithID(iAnswerID).FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                                }
                            }
                        }
                        dbReader.Dispose();
                    }
                }

                /////////////////////////////////////////////
                // Figure out MullValues from Mulls
                /////////////////////////////////////////////

                sSQL =
                    @"SELECT MTMV.MullID,MTMV.MullValueID FROM (MullsToMullValues MTMV INNER JOIN Mulls M ON M.MullID = MTMV.MullID) INNER JOIN MullsToWindowSets MTWS ON M.MullID = MTWS.MullID WHERE MTWS.WindowSetID = @WSID AND M.Orientation = @Orientation";
                // MullValueID is read as text and parsed with new Guid. Text that is not a valid
                // GUID makes the constructor throw. This pass indexes dictInternal directly,
                // without the ContainsKey check the link passes use.
                using (IDbCommand cmd = PPlusConnection.CreateCommand())
                {
                    SetupCommandForExtensibleMullOptions(cmd, PPlusConnection, WSID, type);
                    cmd.CommandText = sSQL;

                    using (dbReader = cmd.ExecuteReader())
                    {
                        while (dbReader.Read())
                        {
                            iMullID = Convert.ToInt32(dbReader["MullID"]);
                            dictInternal[iMullID].MullValueIDs.Add(new Guid(dbReader["MullValueID"].ToString()));
                        }

                        dbReader.Dispose();
                    }
                }

                // set the default answer for each question
                foreach (ExtensibleMullQuestion _Question in questions_hash)
                {
                    // SetDefaultAnswer must run after the answer-link pass, so that each question
                    // copy already holds its full Answers list when its default is applied.
                    _Question.SetDefaultAnswer();
                }

                // Questions are published only on this path. With no options loaded,
                // mull.Questions and mull.MullOptionToQuestions are not set by this method.
                mull.Questions = questions_hash;
            }

        }

        /// <summary>
        /// Returns sDefault unchanged, even when it is null, if EnableTranslator is false.
        /// Otherwise it returns whatever Translator.Translate gives for this table, key value and
        /// column.
        /// </summary>
        internal static string Translate(string sDefault, TranslationTables oCurrentTable, string sKeyColumnValue, string sColumnToTranslate, bool EnableTranslator, Translator Translator)
        {
            string sTranslation = sDefault;
            // Translator is used without a null check, so a caller enabling translation must
            // supply one.
            if (EnableTranslator)
            {
                sTranslation = Translator.Translate(sDefault, oCurrentTable, sKeyColumnValue, sColumnToTranslate);
            }
            return sTranslation;
        }

        #endregion
    }
}
