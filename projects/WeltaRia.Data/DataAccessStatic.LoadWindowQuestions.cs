/*
 * Reads the question layout of a window or window set, builds the product tree a user may see, and
 * loads window set system settings from a database. SQL text is built at run time: the schema
 * version decides which optional columns are selected and read, and remote mode adds NOLOCK table
 * hints. Each row is turned into Question or QuestionGroup objects, with display text passed
 * through Translate. Answers and defaults are filled in only after the reader is closed. The
 * AddInfoLinks and AddInfoLinksSelect helpers share one column naming scheme: a SELECT fragment
 * written with a given prefix can be read back with the same prefix. BuildProductTreeList runs a
 * staged pipeline (load, filter, convert, link, product filter, rename, sort, add window sets,
 * prune) and returns as soon as a stage leaves nothing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using FENMERO.ParadigmSqlRetry;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Appends the groups and questions of one window to window.QuestionGroups. It does not
        /// clear the list first. Grouping depends on the ORDER BY clause: rows come sorted by
        /// GroupOrder and then GroupID, so all rows of a group are adjacent. A new QuestionGroup is
        /// started whenever the GroupID changes. Answers and default answers are loaded only after
        /// the reader and command are disposed, so those calls run their own queries on the same
        /// connection.
        /// </summary>
        internal static void LoadWindowQuestions(AWindow window, IDbConnection Connection, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator, bool RemoteMode, ParadigmPlusAppConfig AppConfig)
        {
            // questions.* supplies every per-question column read below, such as CausesRedraw,
            // ExcludeFromHash and the question's own InfoLink columns. Only the group-level
            // columns are named explicitly.
            string sql = @"SELECT questions.*, questiongroups.groupname, QuestionGroups.backendname as groupbackendname, WindowsToQuestions.DefinesStandard, QuestionGroups.GroupOrder, DefaultAnswer";

            // Each optional column added here has a matching version check in the read loop.
            // Change the two together: reading a column that was not selected fails, and a
            // selected column that is never read is ignored.
            if (SchemaVersion >= DBSchemaVersions.AugustRelease)
            {
                sql += ", QuestionGroups.DefaultExpandedState";
            }
            if (SchemaVersion >= DBSchemaVersions.OctoberRelease)
            {
                // The group's info link columns get a QuestionGroup prefix because questions.*
                // already returns InfoLinkURL, InfoLinkIconURL and InfoLinkToolTipMessage for the
                // question. Without the aliases the group and question values would share names
                // and could not be told apart.
                sql += ", QuestionGroups.InfoLinkURL as QuestionGroupInfoLinkURL, QuestionGroups.InfoLinkIconURL as QuestionGroupInfoLinkIconURL, QuestionGroups.InfoLinkToolTipMessage as QuestionGroupInfoLinkToolTipMessage";
            }

            // The parenthesis opened here closes after the first ON clause. It nests the
            // QuestionGroups–Questions join inside the join to WindowsToQuestions.
            sql += " FROM (QuestionGroups";

            // In remote mode every table gets the SQL Server NOLOCK hint, so the read takes no
            // shared locks and may see uncommitted rows.
            if (RemoteMode)
                sql += " WITH (NOLOCK)";

            sql += " INNER JOIN Questions";

            if (RemoteMode)
                sql += " WITH (NOLOCK)";

            sql += " ON QuestionGroups.GroupID = Questions.GroupID) INNER JOIN WindowsToQuestions";

            if (RemoteMode)
                sql += " WITH (NOLOCK)";

            sql += " ON Questions.QuestionID = WindowsToQuestions.QuestionID";
            sql += " WHERE windowstoquestions.WindowID = @WindowID";
            // This order is what the grouping loop relies on. Ordering by GroupID after GroupOrder
            // keeps two groups that share a GroupOrder from interleaving. QuestionOrder then
            // orders the questions within each group.
            sql += " ORDER BY GroupOrder, Questions.GroupID, QuestionOrder";
            using (IDbCommand cmd = Connection.CreateCommand())
            {
                cmd.CommandText = sql;
                cmd.CommandType = CommandType.Text;

                IDbDataParameter parWindowID = cmd.CreateParameter();
                parWindowID.ParameterName = "@WindowID";
                parWindowID.DbType = DbType.Int32;
                parWindowID.Value = window.WID;

                cmd.Parameters.Add(parWindowID);

                // Holds the group currently being filled across rows. It starts as null, so the
                // first row always creates a group.
                QuestionGroup group = null;

                using (IDataReader dataReader = cmd.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        // The value is parsed through its string form, so it works whether the
                        // provider returns a Guid or text.
                        Guid groupID = new Guid(dataReader["GroupID"].ToString());

                        // Example: rows with group ids A, A, B, B, B give two groups, holding two
                        // questions and three questions.
                        if (group == null || groupID != group.ID)
                        {
                            group = new QuestionGroup();
                            group.ID = groupID;
                            group.Name = Translate(dataReader["GroupName"].ToString(), TranslationTables.tblQuestionGroups, group.ID.ToString(), "GroupName", EnableTranslator, Translator);
                            // The direct string cast expects a non-NULL backend name; a DBNull
                            // value would make the cast throw.
                            group.BackendName = (string)dataReader["groupbackendname"];
                            group.GroupOrder = Convert.ToInt32(dataReader["GroupOrder"]);

                            // When the schema is older or the value is NULL, CurrentState keeps
                            // the default set by QuestionGroup.
                            if (SchemaVersion >= DBSchemaVersions.AugustRelease && dataReader["DefaultExpandedState"] != DBNull.Value)
                            {
                                group.CurrentState = (ExpandedState)Convert.ToInt32(dataReader["DefaultExpandedState"]);
                            }

                            if (SchemaVersion >= DBSchemaVersions.OctoberRelease)
                            {
                                if (dataReader["QuestionGroupInfoLinkURL"] != DBNull.Value)
                                {
                                    group.InfoLinkURL = Translate(dataReader["QuestionGroupInfoLinkURL"].ToString(), TranslationTables.tblQuestionGroups, groupID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
                                }

                                if (dataReader["QuestionGroupInfoLinkIconURL"] != DBNull.Value)
                                {
                                    group.InfoLinkIconURL = Translate(dataReader["QuestionGroupInfoLinkIconURL"].ToString(), TranslationTables.tblQuestionGroups, groupID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
                                }

                                if (dataReader["QuestionGroupInfoLinkToolTipMessage"] != DBNull.Value)
                                {
                                    group.InfoLinkToolTipMessage = Translate(dataReader["QuestionGroupInfoLinkToolTipMessage"].ToString(), TranslationTables.tblQuestionGroups, groupID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                                }
                            }

                            // The group is added to the window once, when it is created. Later
                            // questions are added to this same object through the group variable.
                            window.QuestionGroups.Add(group);
                        }

                        Question question = new Question();
                        // Integer flags become booleans through Int32, so any non-zero value
                        // counts as true. For example, 2 gives true and 0 gives false.
                        question.CausesRedraw = Convert.ToBoolean(Convert.ToInt32(dataReader["CausesRedraw"]));
                        question.QuestionID = new Guid(dataReader["QuestionID"].ToString());
                        question.QuestionType = (QuestionTypes)Convert.ToInt32(dataReader["QuestionType"]);
                        question.UOMConversion = Convert.ToBoolean(Convert.ToInt32(dataReader["uomConversion"]));
                        // The flag is stored twice. Visible can change later at run time, while
                        // DefaultVisible keeps the loaded value as the baseline.
                        bool visible = Convert.ToBoolean(Convert.ToInt32(dataReader["Visible"]));
                        question.Visible = visible;
                        question.DefaultVisible = visible;
                        question.BackendName = (string)dataReader["BackendName"];
                        question.CommonLogicValue = (CommonLogicValues)Convert.ToInt32(dataReader["CommonLogicValue"]);
                        question.DeletesGlass = Convert.ToBoolean(Convert.ToInt32(dataReader["DeleteGlass"]));
                        question.QuestionOrder = Convert.ToInt32(dataReader["QuestionOrder"]);
                        // Unlike the other flags, only exactly 1 counts here. A stored value of 2
                        // gives false, while the ToBoolean conversions above would give true.
                        question.DefinesStandard = Convert.ToInt32(dataReader["DefinesStandard"]) == 1;

                        question.DisplayName = Translate(dataReader["DisplayName"].ToString(), TranslationTables.tblQuestions, question.QuestionID.ToString(), "DisplayName", EnableTranslator, Translator);

                        // A NULL default answer leaves DefaultAnswer unset, so SetDefaultAnswer
                        // later works from whatever Question starts with.
                        object defaultAnswer = dataReader["DefaultAnswer"];
                        if (defaultAnswer != DBNull.Value)
                        {
                            question.DefaultAnswer = Convert.ToString(defaultAnswer);
                        }

                        // These are the question's own info link columns from questions.*, keyed
                        // in translation by the question id. The aliased group columns are read
                        // separately above.
                        if (SchemaVersion >= DBSchemaVersions.OctoberRelease)
                        {
                            object infoLinkURL = dataReader["InfoLinkURL"];
                            if (infoLinkURL != DBNull.Value)
                            {
                                question.InfoLinkURL = Translate(infoLinkURL.ToString(), TranslationTables.tblQuestions, question.QuestionID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
                            }

                            object infoLinkIconURL = dataReader["InfoLinkIconURL"];
                            if (infoLinkIconURL != DBNull.Value)
                            {
                                question.InfoLinkIconURL = Translate(infoLinkIconURL.ToString(), TranslationTables.tblQuestions, question.QuestionID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
                            }

                            object infoLinkToolTipMessage = dataReader["InfoLinkToolTipMessage"];
                            if (infoLinkToolTipMessage != DBNull.Value)
                            {
                                // The tooltip text is stored in MarketingText, but it is
                                // translated under the field name InfoLinkToolTipMessage.
                                question.MarketingText = Translate(infoLinkToolTipMessage.ToString(), TranslationTables.tblQuestions, question.QuestionID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                            }
                        }

                        // There is no schema check for this column. Any exception, whether the
                        // column is missing or the value cannot be converted, is caught and
                        // ignored, so ExcludeFromHash keeps its default.
                        try
                        {
                            object excludeFromHash = dataReader["ExcludeFromHash"];
                            if (excludeFromHash != DBNull.Value)
                            {
                                question.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(excludeFromHash));
                            }
                        }
                        catch
                        {
                        }


                        if (SchemaVersion >= DBSchemaVersions.V3_29)
                        {
                            object includeInAttributeDisplay = dataReader["IncludeInAttributeDisplay"];
                            if (includeInAttributeDisplay != DBNull.Value)
                            {
                                // Convert.ToBoolean is applied to the raw value, so a bit column
                                // maps directly and a numeric column maps non-zero to true.
                                question.IncludeInAttributeDisplay = Convert.ToBoolean(includeInAttributeDisplay);
                            }
                        }

                        if (SchemaVersion >= DBSchemaVersions.AugustRelease3)
                        {
                            object checkConsistency = dataReader["ConsistencyCheck"];
                            if (checkConsistency != DBNull.Value)
                            {
                                question.CheckConsistency = Convert.ToBoolean(checkConsistency);
                            }

                            object ConsistencyLocked = dataReader["ConsistencyCheckLockedForExternal"];
                            if (ConsistencyLocked != DBNull.Value)
                            {
                                question.InconsistencyCheckLocked = Convert.ToBoolean(ConsistencyLocked);
                            }
                        }

                        if (SchemaVersion >= DBSchemaVersions.V5_1)
                        {
                            object preserveOnTransform = dataReader["PreserveOnTransform"];
                            if (preserveOnTransform != DBNull.Value)
                            {
                                // Only positive values count as true. For example, 3 gives true,
                                // while 0 or -1 give false.
                                question.PreserveOnTransform = Convert.ToInt32(preserveOnTransform) > 0;
                            }
                        }


                        // Same pattern as ExcludeFromHash: a missing or unconvertible
                        // UnansweredStopType is silently skipped with no version check.
                        try
                        {
                            if (dataReader["UnansweredStopType"] != DBNull.Value)
                            {
                                question.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(dataReader["UnansweredStopType"]);
                            }
                        }
                        catch
                        {
                        }

                        // The && short-circuits, so on older schemas the column that was never
                        // selected is not looked up.
                        if (SchemaVersion >= DBSchemaVersions.V3_41 && dataReader["RequireAllUnitsInWindowSetSelected"] != DBNull.Value)
                        {
                            question.RequireAllUnitsInWindowSetSelected = Convert.ToBoolean(dataReader["RequireAllUnitsInWindowSetSelected"]);
                        }

                        if (SchemaVersion >= DBSchemaVersions.ThreeDot74 && dataReader["AllowDrawingPreview"] != DBNull.Value)
                        {
                            question.AllowDrawingPreview = Convert.ToBoolean(dataReader["AllowDrawingPreview"]);
                        }

                        // group cannot be null here, because the first row always creates one
                        // before this point.
                        group.Questions.Add(question);
                    }
                }
            }

            // This runs after the reader is disposed, so it can issue its own query on the same
            // connection to fill answers into the groups just built.
            LoadWindowQuestionAnswers(window, Connection, SchemaVersion, EnableTranslator, Translator, RemoteMode);
            // Passes window.ParadigmPlusAppConfig, the window's own config, rather than the
            // AppConfig parameter.
            SetDefaultAnswer(window.QuestionGroups, window.ParadigmPlusAppConfig);
        }

        /// <summary>
        /// Convenience overloads that pass an empty prefix and/or suffix down to the full reader
        /// version.
        /// </summary>
        public static void AddInfoLinks(IInfoLinkEntity item, IDataReader reader, TranslationTables translationTables, string id, bool enableTranslator, Translator translator)
        {
            AddInfoLinks("", item, reader, translationTables, id, enableTranslator, translator);
        }
        public static void AddInfoLinks(string prefix, IInfoLinkEntity item, IDataReader reader, TranslationTables translationTables, string id, bool enableTranslator, Translator translator)
        {
            AddInfoLinks(prefix, item, reader, "", translationTables, id, enableTranslator, translator);
        }

        /// <summary>
        /// The column name is prefix + base name + suffix. For example, prefix "LayoutQuestions"
        /// reads "LayoutQuestionsInfoLinkURL", which matches the alias written by
        /// AddInfoLinksSelect("LayoutQuestions"). A NULL column becomes an empty string through
        /// DBNull.ToString before it is translated.
        /// </summary>
        public static void AddInfoLinks(string prefix, IInfoLinkEntity item, IDataReader reader, string suffix, TranslationTables translationTables, string id, bool enableTranslator, Translator translator)
        {
            item.InfoLinkURL = reader[prefix + "InfoLinkURL" + suffix].ToString();
            item.InfoLinkToolTipMessage = reader[prefix + "InfoLinkToolTipMessage" + suffix].ToString();
            item.InfoLinkIconURL = reader[prefix + "InfoLinkIconURL" + suffix].ToString();
            TranslateInfoLinks(item, translationTables, id, enableTranslator, translator);
        }

        /// <summary>
        /// Overwrites each of the three values with its translation, looked up by table, entity id
        /// and field name. This must run after the raw values are assigned.
        /// </summary>
        private static void TranslateInfoLinks(IInfoLinkEntity item, TranslationTables translationTables, string id, bool enableTranslator, Translator translator)
        {
            item.InfoLinkURL = Translate(item.InfoLinkURL, translationTables, id, "InfoLinkURL", enableTranslator, translator);
            item.InfoLinkToolTipMessage = Translate(item.InfoLinkToolTipMessage, translationTables, id, "InfoLinkToolTipMessage", enableTranslator, translator);
            item.InfoLinkIconURL = Translate(item.InfoLinkIconURL, translationTables, id, "InfoLinkIconURL", enableTranslator, translator);
        }


        /// <summary>
        /// DataRow counterpart of the reader overloads. It uses the same naming, with tableName as
        /// the prefix.
        /// </summary>
        public static void AddInfoLinks(string tableName, IInfoLinkEntity item, DataRow dataRow, TranslationTables translationTables, string id, bool enableTranslator, Translator translator)
        {
            AddInfoLinks(tableName, item, dataRow, "", translationTables, id, enableTranslator, translator);
        }

        /// <summary>
        /// As with the reader version, a DBNull cell turns into an empty string before translation.
        /// </summary>
        public static void AddInfoLinks(string tableName, IInfoLinkEntity item, DataRow dataRow, string suffix, TranslationTables translationTables, string id, bool enableTranslator, Translator translator)
        {
            item.InfoLinkURL = dataRow[tableName + "InfoLinkURL" + suffix].ToString();
            item.InfoLinkToolTipMessage = dataRow[tableName + "InfoLinkToolTipMessage" + suffix].ToString();
            item.InfoLinkIconURL = dataRow[tableName + "InfoLinkIconURL" + suffix].ToString();
            TranslateInfoLinks(item, translationTables, id, enableTranslator, translator);
        }

        private static string AddInfoLinksSelect()
        {
            return AddInfoLinksSelect("", "");
        }

        public static string AddInfoLinksSelect(string Prefix)
        {
            return AddInfoLinksSelect(Prefix, "");
        }
        /// <summary>
        /// Returns a fragment that starts with a comma and ends with a space, so it can follow an
        /// existing column list and come before FROM. For example, Prefix "LayoutQuestions" and an
        /// empty suffix give ",LayoutQuestions.InfolinkURL as LayoutQuestionsInfolinkURL,…". An
        /// empty Prefix drops the dot and gives ",InfolinkURL as InfolinkURL,…".
        /// </summary>
        public static string AddInfoLinksSelect(string Prefix, string sSuffix)
        {
            string retString = "";
            retString += "," + Prefix + (string.IsNullOrEmpty(Prefix) ? "" : ".").ToString() + "InfolinkURL" + sSuffix + " as " + Prefix + "InfolinkURL" + sSuffix + "," +
                        Prefix + (string.IsNullOrEmpty(Prefix) ? "" : ".").ToString() + "InfolinkIconURL" + sSuffix + " as " + Prefix + "InfolinkIconURL" + sSuffix + "," +
                        Prefix + (string.IsNullOrEmpty(Prefix) ? "" : ".").ToString() + "InfoLinkToolTipMessage" + sSuffix + " as " + Prefix + "InfoLinkToolTipMessage" + sSuffix + " ";

            return retString;
        }

        /// <summary>
        /// Builds a flat list of layout questions for one window set, in QuestionOrder, with no
        /// grouping. Answers are fetched per question after the reader is closed, and default
        /// answers are applied last using the AppConfig parameter.
        /// </summary>
        internal static QuestionList GetWindowSetLayoutQuestions(int WSID, DBSchemaVersions SchemaVersion, bool IsRemote, DataProviderType? LocalDataProviderType, bool EnableTranslator, Translator Translator, IDbConnection Connection, ParadigmPlusAppConfig AppConfig)
        {
            QuestionList questions = new QuestionList();

            string sql = "SELECT LayoutQuestions.QuestionID,LayoutQuestions.Visible,LayoutQuestions.DisplayName,LayoutQuestions.QuestionType,LayoutQuestions.uomConversion,LayoutQuestions.CallQuestionChangeLogic,LayoutQuestions.QuestionOrder,layoutquestions.layoutquestiontype,LayoutQuestions.backendname,LayOutQuestions.questionorder,WindowSetsToLayoutQuestions.DefaultAnswer";

            if (SchemaVersion >= DBSchemaVersions.V3_29)
            {
                sql += ",IncludeInAttributeDisplay";
            }

            if (SchemaVersion >= DBSchemaVersions.AugustRelease3)
            {
                sql += ",ConsistencyCheck,ConsistencyCheckLockedForExternal";
            }

            if (SchemaVersion >= DBSchemaVersions.ThreeDot74)
            {
                // Info link columns are aliased with the LayoutQuestions prefix, and the
                // AddInfoLinks call below reads them back with the same prefix.
                sql += AddInfoLinksSelect("LayoutQuestions");
            }

            sql += " FROM LayoutQuestions ";

            if (IsRemote)
                sql += "WITH (NOLOCK) ";

            sql += "INNER JOIN WindowSetsToLayoutQuestions ";

            if (IsRemote)
                sql += "WITH (NOLOCK) ";

            sql += "ON LayoutQuestions.QuestionID = WindowSetsToLayoutQuestions.QuestionID ";

            // The window set id is always sent as a parameter and never concatenated into the
            // text.
            sql += "WHERE WindowSetsToLayoutQuestions.WindowSetID = @WSID order by LayoutQuestions.QuestionOrder";
            using (IDbCommand cmd = Connection.CreateCommand())
            {
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = sql;
                IDbDataParameter WSIDPar = cmd.CreateParameter();
                WSIDPar.ParameterName = "@WSID";
                WSIDPar.DbType = DbType.Int32;
                WSIDPar.Value = WSID;
                cmd.Parameters.Add(WSIDPar);
                using (IDataReader dataReader = cmd.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        Question question = new Question();

                        question.QuestionID = new Guid(dataReader["QuestionID"].ToString());
                        question.QuestionType = (QuestionTypes)Convert.ToInt32(dataReader["QuestionType"]);
                        question.UOMConversion = Convert.ToBoolean(Convert.ToInt32(dataReader["uomConversion"]));
                        question.DisplayName = Translate(dataReader["DisplayName"].ToString(), TranslationTables.tblLayoutQuestions, question.QuestionID.ToString(), "DisplayName", EnableTranslator, Translator);
                        bool visible = Convert.ToBoolean(Convert.ToInt32(dataReader["Visible"]));
                        question.Visible = visible;
                        question.DefaultVisible = visible;
                        question.LayoutQuestionType = (LayoutQuestionTypes)Convert.ToInt32(dataReader["LayoutQuestionType"]);
                        question.BackendName = (string)dataReader["BackendName"];
                        // This uses the same version check as the SELECT fragment above. If the
                        // two differ, the prefixed columns would be missing when read.
                        if (SchemaVersion >= DBSchemaVersions.ThreeDot74)
                        {
                            AddInfoLinks("LayoutQuestions", question as IInfoLinkEntity, dataReader, TranslationTables.tblLayoutQuestions, question.QuestionID.ToString(), EnableTranslator, Translator);
                        }

                        if (SchemaVersion >= DBSchemaVersions.V3_29 && dataReader["IncludeInAttributeDisplay"] != DBNull.Value)
                        {
                            question.IncludeInAttributeDisplay = Convert.ToBoolean(dataReader["IncludeInAttributeDisplay"]);
                        }

                        if (SchemaVersion >= DBSchemaVersions.AugustRelease3)
                        {
                            if (dataReader["ConsistencyCheck"] != DBNull.Value)
                            {
                                question.CheckConsistency = Convert.ToBoolean(dataReader["ConsistencyCheck"]);
                            }

                            if (dataReader["ConsistencyCheckLockedForExternal"] != DBNull.Value)
                            {
                                question.InconsistencyCheckLocked = Convert.ToBoolean(dataReader["ConsistencyCheckLockedForExternal"]);
                            }
                        }


                        // Unlike the window query, QuestionOrder and DefaultAnswer are checked for
                        // NULL here, and both keep their defaults when NULL.
                        if (dataReader["QuestionOrder"] != DBNull.Value)
                        {
                            question.QuestionOrder = Convert.ToInt32(dataReader["QuestionOrder"]);
                        }
                        if (dataReader["DefaultAnswer"] != DBNull.Value)
                        {
                            question.DefaultAnswer = (string)dataReader["DefaultAnswer"];
                        }

                        questions.Add(question);
                    }
                }
                // This loop runs after the reader is disposed, and each call issues its own query.
                // A window set with N layout questions costs N extra round trips.
                foreach (Question question in questions)
                {
                    question.Answers = GetLayoutQuestionAnswers(WSID, question, Connection, IsRemote, LocalDataProviderType, EnableTranslator, Translator, SchemaVersion);
                }
                // Default answers need the answer lists filled in by the loop above, so this call
                // must come after it.
                SetDefaultAnswer(questions, AppConfig);
            }
            return questions;
        }

        internal static SystemSettingList GetWindowSetSystemSettings(int windowSetID, DBSchemaVersions schemaVersion, bool remote, IDbConnection connection)
        {
            SystemSettingList systemSettings = new SystemSettingList();

            using (IDbCommand cmd = connection.CreateCommand())
            {
                DBFactory.AddParameterInt32(cmd, "@WSID", windowSetID);

                if (remote)
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Schema V3_44 and later use the name without the sp_ prefix. Older remote
                    // schemas keep the sp_ name.
                    if (schemaVersion >= DBSchemaVersions.V3_44)
                        cmd.CommandText = "GetWindowSetSystemSettings";
                    else
                        cmd.CommandText = "sp_GetWindowSetSystemSettings";
                }
                else
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandText = "select ID, Name, SysValue from WindowSetSystemSettings where WindowSetID = @WSID";
                }

                using (IDataReader dataReader = cmd.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        SystemSetting systemSetting = new SystemSetting();

                        systemSetting.ID = new Guid(dataReader["ID"].ToString());
                        systemSetting.Name = (string)dataReader["Name"];
                        // SysValue is read as a double and narrowed to float, so values are kept
                        // only to single precision.
                        systemSetting.Value = (float)Convert.ToDouble(dataReader["SysValue"]);

                        systemSettings.Add(systemSetting);
                    }
                }
            }

            return systemSettings;
        }

        /// <summary>
        /// Each stage can remove nodes, and the method returns the list as soon as it is empty, so
        /// later queries are skipped. filteredWindowsetsCache is passed by ref to
        /// ApplyProductFilters and AddWindowSets, so results filtered in one stage can be seen by
        /// the next and by the caller.
        /// </summary>
        internal static TreeNodeList BuildProductTreeList(
            bool loadWindowsetsIntoTree,
            int tokenID,
            bool pruneTreeNodesWithoutWindowsets,
            string securityXML,
            OnDemandConnection connection,
            DataProviderType? localDataProviderType,
            DBSchemaVersions schemaVersion,
            ParadigmPlusAppConfig appConfig,
            TormeVex.ProductGroups.LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
            TormeVex.ProductGroups.clsProductGroupsHelper productGroupHelper,
            Hashtable productGroups,
            ClientInfo client,
            ZALDETIA.User.clsUser user,
            WebConfiguratorContext currentContext,
            string businessSegmentCode,
            int brandID,
            bool enableTranslator,
            Translator translator,
            HashSet<int> restrictToWindowSetIDs,
            ref HashSet<int> filteredWindowsetsCache,
            TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet cpfRuleSets,
            WeltaRia.Data.Cache.FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            //Lets build a list of tree nodes that the user has the ability to see.
            //First we will need to get a list of tree nodes that the user has selected.
            //Then we will need to prune off the branches of the tree they have access to
            //(If they are set to prune)
            //Then we will pull all of the product groups
            TreeNodeList list = new TreeNodeList();
            // A null client is replaced with a fresh ClientInfo, so that later stages and
            // client.ClientID can be used. The replacement is local and is not returned to the
            // caller.
            if (client == null)
            {
                client = new ClientInfo();
            }

            // Loads every tree row through the object cache, with the given time-to-live settings.
            // Filtering happens afterwards, in memory, on this list.
            List<CachedTreeNode> cachedTreeNodes = LoadTreeTable(schemaVersion, localDataProviderType, connection, cache, cacheSettings, enableTranslator, translator);

            if (cachedTreeNodes.Count == 0)
            {
                return list;
            }

            //All security filters we need to do to the product tree are performed below
            //Make sure to not do any queries if we do not need to do so after each step
            //of security.

            cachedTreeNodes = FilterTreeRecords(cachedTreeNodes, securityXML, appConfig, tokenID,
                usedProductGroupObjectFilterTypes, productGroupHelper,
                productGroups, client, businessSegmentCode);

            if (cachedTreeNodes.Count == 0)
            {
                return list;
            }

            // Convert to normal tree nodes
            Dictionary<int, TreeNodeWithParent> normalTreeNodes = ConvertTreeNodes(cachedTreeNodes, brandID);

            //Build our hierarchy into the main list of tree nodes that will be returned.
            BuildHierarchy(normalTreeNodes, list);

            if (list.Count == 0)
            {
                return list;
            }

            ApplyProductFilters(list, ref filteredWindowsetsCache, connection, localDataProviderType, client, user, currentContext, schemaVersion, cache, cacheSettings, cpfRuleSets);

            if (list.Count == 0)
            {
                return list;
            }

            //Alternate Descriptions step (WindowSet names)
            IReadOnlyList<AlternateDescriptions> altDescs = GetAltDescriptions(client.ClientID, connection, schemaVersion, localDataProviderType, cache, cacheSettings);

            // normalTreeNodes is keyed by tree id. A description with a null TreeID, or one for a
            // node already filtered out, finds no entry and is skipped.
            if (altDescs.Count > 0)
            {
                foreach (AlternateDescriptions desc in altDescs)
                {
                    TreeNodeWithParent normalTreeNode;

                    if (desc.TreeID != null
                        && normalTreeNodes.TryGetValue(desc.TreeID.Value, out normalTreeNode))
                    {
                        // Update the display name in the actual tree node
                        normalTreeNode.TreeNode.DisplayName = desc.AlternateNodeName;
                    }
                }
            }

            //Up to this point, most of the sorting was NOT done to save time.  However, it needs to be sorted properly before returning the filtered items below.
            //Sorting should never be expensive unless there are vastly many many more items than were put into the list and therefore the list was saved from sorting at least once before.

            //Sort the items now
            TreeNodeComparer treeNodeComparer = new TreeNodeComparer();

            //Sort the tree items that were added so far.
            list.Sort(treeNodeComparer);

            //now sort the children
            foreach (TreeNode node in list)
            {
                // Every top-level node is cast to NormalTreeNode. A node of any other TreeNode
                // type here would make the cast throw.
                SortTreeChildren((NormalTreeNode)node, treeNodeComparer);
            }

            //Now if the caller wants to recurse down and include the WindowSets in with the TreeNode, all of the windowsets
            //will be traversed and added to the appropriate tree nodes below

            if (loadWindowsetsIntoTree)
            {
                foreach (TreeNode treeNode in list)
                {
                    // Window sets are added after sorting and per top-level node.
                    // restrictToWindowSetIDs limits which window sets may be attached.
                    AddWindowSets((NormalTreeNode)treeNode, restrictToWindowSetIDs, appConfig, usedProductGroupObjectFilterTypes,
                        brandID, productGroupHelper, productGroups, client, user, currentContext,
                        businessSegmentCode, securityXML, localDataProviderType, connection, enableTranslator,
                        translator, schemaVersion, ref filteredWindowsetsCache, cpfRuleSets, cache, cacheSettings);
                }

                // If we have the windowsets loaded into the tree then we would like to
                // propagate visibility of the tree narrow the amount of data we return 
                // based on user security filters
                if (pruneTreeNodesWithoutWindowsets)
                {
                    // Pruning here uses the window set nodes just attached, instead of a separate
                    // query for included tree ids.
                    TrimTreeNodesWithoutWindowSetNodes(list);
                }
            }
            else if (pruneTreeNodesWithoutWindowsets)
            {
                // If we don't have the windowsets loaded into the tree we will need
                // to just simply return just the visibility for the tree nodes
                TrimTree(list, GetIncludedTreeIDs(restrictToWindowSetIDs, restrictToWindowSetIDs == null, localDataProviderType, connection, false, cache, cacheSettings));
            }

            // On every path the same list instance is returned, empty when any stage removed all
            // nodes.
            return list;
        }

        /// <summary>
        /// From schema V3_32 on, the Tag column is assumed to exist and no query runs. Older
        /// schemas are probed by selecting one Tag value, and any exception is taken to mean the
        /// column is absent. SQLite gets "SELECT Tag FROM Tree LIMIT 1"; other providers, including
        /// a null provider type, get "SELECT TOP 1 Tag FROM Tree".
        /// </summary>
        private static bool HasTreeTagColumn(OnDemandConnection connection, DBSchemaVersions schemaVersion, DataProviderType? localDataProviderType)
        {
            bool retVal = true;

            if (schemaVersion < DBSchemaVersions.V3_32)
            {
                using (IDbCommand cmd = connection.Connection.CreateCommand())
                {
                    cmd.CommandType = CommandType.Text;

                    bool isSqlite = localDataProviderType.HasValue && localDataProviderType.Value == DataProviderType.SQLite;

                    string sql = "SELECT ";
                    if (!isSqlite)
                    {
                        sql += "TOP 1 ";
                    }
                    sql += "Tag FROM Tree";
                    if (isSqlite)
                    {
                        sql += " LIMIT 1";
                    }

                    cmd.CommandText = sql;

                    try
                    {
                        // The result is discarded; only whether the query throws matters. An empty
                        // Tree table still succeeds and returns true.
                        cmd.ExecuteScalar();
                    }
                    catch
                    {
                        retVal = false;
                    }
                }
            }

            return retVal;
        }
    }
}
