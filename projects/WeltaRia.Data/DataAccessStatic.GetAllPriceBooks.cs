/*
 * Loads price books and nomenclature data over a caller-supplied connection, which none of these
 * methods open or close, and builds result objects row by row from data readers. Most methods
 * check DBSchemaVersions first and skip queries or columns that older schemas lack, returning an
 * empty list, null or 0 instead. A remote flag, or in one method a missing provider type, adds
 * WITH (NOLOCK) hints to the SQL. GetAllNomenclatureMappingRules loads rules first and then
 * attaches child rows from several tables through an ID lookup. RunNomenclatureSearch builds one
 * subquery per question/answer pair and drops window sets held in a lazily filled exclusion set,
 * while GetNomenclatureVersionID resolves a version through GetEffectiveNomenclatureVersions.
 */
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data;
using WeltaRia.Data.Cache;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Returns an empty list for schemas below Ver2_8_0 without touching the database. From
        /// Ver3_5_4 the rows come from PriceBooksIdentityID instead of PriceBooks. Each row needs
        /// ID and Name columns, and Name is cast straight to string.
        /// </summary>
        internal static PKPriceBookList GetAllPriceBooks(IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion)
        {
            PKPriceBookList oPriceBooks = new PKPriceBookList();
            if (SchemaVersion >= DBSchemaVersions.Ver2_8_0)
            {
                string sSQL = "SELECT * FROM " + (SchemaVersion >= DBSchemaVersions.Ver3_5_4 ? "PriceBooksIdentityID" : "PriceBooks");
                // WITH (NOLOCK) is a SQL Server table hint that must follow the table name, so it
                // is appended only after the table has been chosen, and only in remote mode.
                if (RemoteMode) sSQL = sSQL + " WITH (NOLOCK)";
                using (IDbCommand mCommand = Connection.CreateCommand())
                {
                    mCommand.CommandText = sSQL;
                    using (IDataReader mReader = mCommand.ExecuteReader())
                    {
                        while (mReader.Read())
                        {
                            oPriceBooks.Add(new PKPriceBook(Convert.ToInt32(mReader["ID"]), (string)mReader["Name"]));
                        }
                        // Returning inside both using blocks still disposes the reader and the
                        // command before the list reaches the caller.
                        return oPriceBooks;
                    }
                }
            }

            // Reached only for schemas older than Ver2_8_0, so the list is empty here.
            return oPriceBooks;
        }

        /// <summary>
        /// Builds a new bag that holds only the DesignPoint, TabletBrabeRen and WebAPI entries.
        /// Any other key in the source bag is left out, and a missing key is simply not added.
        /// </summary>
        internal static Hashtable GetPropertyBagForClone(Hashtable propBag)
        {
            // Hashtable.Contains tests the key, so a key stored with a null value is still copied,
            // with null as its value.
            Hashtable propBagForClone = new Hashtable();
            if (propBag.Contains("DesignPoint")) { propBagForClone.Add("DesignPoint", propBag["DesignPoint"]); }
            if (propBag.Contains("TabletBrabeRen")) { propBagForClone.Add("TabletBrabeRen", propBag["TabletBrabeRen"]); }
            if (propBag.Contains("WebAPI")) { propBagForClone.Add("WebAPI", propBag["WebAPI"]); }
            return propBagForClone;
        }

        /// <summary>
        /// Ver8_7_0 is the threshold at which the search pruning, the assessment queries and the
        /// effective-version query start using the NomenclatureRole column, so all of them gate on
        /// this one check.
        /// </summary>
        internal static bool HasNomenclatureRole(DBSchemaVersions schemaVersion)
        {
            return schemaVersion >= DBSchemaVersions.Ver8_7_0;
        }

        /// <summary>
        /// Collects the TreeID of every window set reached from a nomenclature, then passes that
        /// set and skipIDs to TrimTree. Returns true when the tree still has nodes afterwards, or
        /// when a TreeID of 0 was found even though the tree is empty. For example, an emptied tree
        /// with query results {0, 4} still yields true.
        /// </summary>
        internal static bool PruneNomenclatureProductSearchTree(IDbConnection connection, DataProviderType? providerType, TreeNodeList tree, DBSchemaVersions schemaVersion, HashSet<int> skipIDs)
        {
            HashSet<int> windowsToInclude = new HashSet<int>();

            using (IDbCommand command = connection.CreateCommand())
            {
                // Here the hint depends on providerType being null, not on a remote flag as in the
                // other methods, so any given provider type drops the hint.
                string providerOptions = (!providerType.HasValue ? " with (NOLOCK)" : string.Empty);
                string commandText = "select distinct ws.TreeID from Nomenclatures n" + providerOptions + " inner join Windowsets ws" + providerOptions + " on n.WindowSetID = ws.WindowSetID";
                if (HasNomenclatureRole(schemaVersion))
                {
                    // From Ver8_7_0 only nomenclatures with no role or role 0 count. Role-1
                    // nomenclatures, which GetAssessmentNomenclatureProducts lists, therefore add
                    // no TreeIDs.
                    commandText += " where (n.NomenclatureRole is null or n.NomenclatureRole = 0)";
                }
                command.CommandText = commandText;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        windowsToInclude.Add(Convert.ToInt32(reader[0]));
                    }
                }
            }

            // Count is read after TrimTree returns, so the result reflects whatever TrimTree did
            // to the caller's list.
            TrimTree(tree, windowsToInclude, skipIDs);
            return tree.Count != 0 || windowsToInclude.Contains(0);
        }

        /// <summary>
        /// Lists role-1 nomenclatures with their window set name and icon, ordered by the window
        /// set's fldOrder. Below Ver8_7_0 the list is empty. Every entry is marked enabled with
        /// ProductId 0.
        /// </summary>
        internal static List<AssessmentTQProduct> GetAssessmentNomenclatureProducts(IDbConnection Connection, DBSchemaVersions SchemaVersion)
        {
            List<AssessmentTQProduct> assessmentNomenclatures = new List<AssessmentTQProduct>();
            if (HasNomenclatureRole(SchemaVersion))
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    // The inner join drops any nomenclature whose WindowSetID has no matching
                    // WindowSets row.
                    command.CommandText = "SELECT N.ID,N.BackendName,N.DisplayName,N.WindowSetID,WS.Icon,WS.DISPNAME FROM Nomenclatures N INNER JOIN WindowSets WS ON N.WindowSetID = WS.WindowSetID WHERE N.NomenclatureRole = 1 ORDER BY WS.fldOrder"; //assume schema version is greater than 8.7.0
                    using (IDataReader dr = command.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            var nomenclatureProduct = new AssessmentTQProduct();
                            nomenclatureProduct.NomenclatureID = Convert.ToInt32(dr[0]);
                            nomenclatureProduct.NomenclatureBackendName = dr[1].ToString();
                            nomenclatureProduct.NomenclatureDisplayName = dr[2].ToString();
                            nomenclatureProduct.WSID = Convert.ToInt32(dr[3]);
                            var icon = dr[4];
                            // A DBNull icon becomes null, and any other value is cast to a byte
                            // array.
                            nomenclatureProduct.Icon = icon == null || icon == DBNull.Value ? null : (byte[])icon;
                            nomenclatureProduct.WSDisplayName = dr[5].ToString();
                            nomenclatureProduct.Enabled = true;
                            nomenclatureProduct.ProductId = 0;
                            assessmentNomenclatures.Add(nomenclatureProduct);
                        }
                    }
                }
            }
            return assessmentNomenclatures;
        }

        /// <summary>
        /// Looks up a single nomenclature by ID, whatever its role. Returns null when the schema is
        /// older than Ver8_7_0 or no row matches. Unlike the list method, it leaves Icon and
        /// WSDisplayName unset.
        /// </summary>
        internal static AssessmentTQProduct GetAssessmentNomenclatureInfo(int NomenclatureID, IDbConnection Connection, DBSchemaVersions SchemaVersion)
        {
            AssessmentTQProduct assessmentNomenclature = null;
            if (HasNomenclatureRole(SchemaVersion))
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    DBFactory.AddParameterInt32(command, "@ID", NomenclatureID);
                    command.CommandText = "SELECT ID,BackendName,DisplayName,WindowSetID FROM Nomenclatures WHERE ID = @ID"; //assume schema version is greater than 8.7.0
                    using (IDataReader dr = command.ExecuteReader())
                    {
                        // Only the first row is read, so any further rows with the same ID are
                        // ignored.
                        if (dr.Read())
                        {
                            assessmentNomenclature = new AssessmentTQProduct();
                            assessmentNomenclature.NomenclatureID = Convert.ToInt32(dr[0]);
                            assessmentNomenclature.NomenclatureBackendName = dr[1].ToString();
                            assessmentNomenclature.NomenclatureDisplayName = dr[2].ToString();
                            assessmentNomenclature.WSID = Convert.ToInt32(dr[3]);
                            assessmentNomenclature.ProductId = 0;
                            assessmentNomenclature.Enabled = true;
                        }
                    }
                }
            }
            return assessmentNomenclature;
        }

        internal static NomenclatureMappingRuleList GetAllNomenclatureMappingRules(IDbConnection connection, bool remote, DataProviderType? providerType, int versionID, DBSchemaVersions eDBSchemaVersion)
        {
            var rules = new NomenclatureMappingRuleList();
            var rulesLookup = new Dictionary<int, NomenclatureMappingRule>();
            using (IDbCommand command = connection.CreateCommand())
            {
                DBFactory.AddParameterInt32(command, "@VersionID", versionID);
                string parameterr;

                #region Rules
                if (remote)
                {
                    parameterr = "SELECT ID, NomenclatureQuestionID, NomenclatureAnswerID FROM NomenclatureMappingRules WITH (NOLOCK) WHERE VersionID = @VersionID ORDER BY RuleOrder";
                }
                else
                {
                    parameterr = "SELECT ID, NomenclatureQuestionID, NomenclatureAnswerID FROM NomenclatureMappingRules WHERE VersionID = @VersionID ORDER BY RuleOrder";
                }
                command.CommandText = parameterr;
                // Each reader is closed by its using block before the next CommandText runs, which
                // providers that allow one open reader per connection need.
                using (IDataReader dr = command.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        var newRule = new NomenclatureMappingRule()
                        {
                            ID = Convert.ToInt32(dr.GetValue(0)),
                            NomenclatureAnswer = new QAPair(DBFactory.GetGUID(providerType, dr.GetValue(1)), DBFactory.GetGUID(providerType, dr.GetValue(2)))
                        };
                        rules.Add(newRule);
                        // Uses indexer assignment rather than Add. If two rows share an ID, both
                        // stay in rules, but the lookup keeps the later one, so every child row
                        // attaches only to that one.
                        rulesLookup[newRule.ID] = newRule;
                    }
                }
                // With no rules there is nothing to attach to, so all child queries are skipped
                // and an empty list is returned.
                if (rules.Count > 0)
                {
                    #endregion
                    #region Window Sets
                    if (remote)
                    {
                        parameterr = "SELECT RuleID, WindowSetID FROM NomenclatureMappingRulesToWindowSets WITH (NOLOCK) WHERE VersionID = @VersionID";
                    }
                    else
                    {
                        parameterr = "SELECT RuleID, WindowSetID FROM NomenclatureMappingRulesToWindowSets WHERE VersionID = @VersionID";
                    }
                    command.CommandText = parameterr;
                    using (IDataReader dr = command.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            int ruleID = Convert.ToInt32(dr.GetValue(0));
                            NomenclatureMappingRule rule;
                            if (rulesLookup.TryGetValue(ruleID, out rule))
                            {
                                // Lists are created on the first child row. A rule with no
                                // matching rows keeps WindowSetIDs null rather than an empty list,
                                // and the same holds for SeriesIDs, WindowAnswers, WrappingAnswers
                                // and LayoutAnswers.
                                if (rule.WindowSetIDs == null) 
                                { 
                                    rule.WindowSetIDs = new List<int>(); 
                                }
                                rule.WindowSetIDs.Add(Convert.ToInt32(dr.GetValue(1)));
                            }
                        }
                    }
                    #endregion
                    #region Series
                    if (remote)
                    {
                        parameterr = "SELECT RuleID, TemplateType, TemplateID FROM NomenclatureMappingRulesToTemplates WITH (NOLOCK) WHERE VersionID = @VersionID";
                    }
                    else
                    {
                        parameterr = "SELECT RuleID, TemplateType, TemplateID FROM NomenclatureMappingRulesToTemplates WHERE VersionID = @VersionID";
                    }
                    command.CommandText = parameterr;
                    using (IDataReader dr = command.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            int ruleID = Convert.ToInt32(dr.GetValue(0));
                            NomenclatureMappingRule rule;
                            if (rulesLookup.TryGetValue(ruleID, out rule))
                            {
                                int templateType = Convert.ToInt32(dr.GetValue(1));
                                int templateID = Convert.ToInt32(dr.GetValue(2));
                                // Only template type 1 becomes a series ID, and rows of any other
                                // type are read and discarded.
                                if (templateType == 1)
                                {
                                    if (rule.SeriesIDs == null) { rule.SeriesIDs = new List<int>(); }
                                    rule.SeriesIDs.Add(templateID);
                                }
                            }
                        }
                    }
                    #endregion
                    #region Window Answers
                    if (remote)
                    {
                        parameterr = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToAnswers WITH (NOLOCK) WHERE VersionID = @VersionID";
                    }
                    else
                    {
                        parameterr = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToAnswers WHERE VersionID = @VersionID";
                    }
                    command.CommandText = parameterr;
                    using (IDataReader dr = command.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            int ruleID = Convert.ToInt32(dr.GetValue(0));
                            NomenclatureMappingRule rule;
                            if (rulesLookup.TryGetValue(ruleID, out rule))
                            {
                                if (rule.WindowAnswers == null) { rule.WindowAnswers = new QAPairList(); }
                                // Each window answer keeps its group ID, group order and question
                                // order and is tagged as Window level. This keeps it
                                // distinguishable from the wrapping and layout answers, which go
                                // into separate lists.
                                rule.WindowAnswers.Add(new QAPair(DBFactory.GetGUID(providerType, dr.GetValue(1)), DBFactory.GetGUID(providerType, dr.GetValue(2)))
                                {
                                    GroupID = DBFactory.GetGUID(providerType, dr.GetValue(3)),
                                    GroupOrder = Convert.ToInt32(dr.GetValue(4)),
                                    QuestionOrder = Convert.ToInt32(dr.GetValue(5)),
                                    QuestionLevel = QAPairQuestionLevel.Window
                                });
                            }
                        }
                    }
                    #endregion
                    #region Wrapping Answers
                    // Wrapping answers need Ver6_6_0, while layout answers and grille patterns
                    // need only Ver6_5_0. Each block checks its own threshold, so a schema between
                    // the two loads layout data but no wrapping answers.
                    if (eDBSchemaVersion >= DBSchemaVersions.Ver6_6_0)
                    {
                        if (remote)
                        {
                            parameterr = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToWrappingAnswers WITH (NOLOCK) WHERE VersionID = @VersionID";
                        }
                        else
                        {
                            parameterr = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToWrappingAnswers WHERE VersionID = @VersionID";
                        }
                        command.CommandText = parameterr;
                        using (IDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                int ruleID = Convert.ToInt32(dr.GetValue(0));
                                NomenclatureMappingRule rule;
                                if (rulesLookup.TryGetValue(ruleID, out rule))
                                {
                                    if (rule.WrappingAnswers == null) { rule.WrappingAnswers = new QAPairList(); }
                                    rule.WrappingAnswers.Add(new QAPair(DBFactory.GetGUID(providerType, dr.GetValue(1)), DBFactory.GetGUID(providerType, dr.GetValue(2)))
                                    {
                                        GroupID = DBFactory.GetGUID(providerType, dr.GetValue(3)),
                                        GroupOrder = Convert.ToInt32(dr.GetValue(4)),
                                        QuestionOrder = Convert.ToInt32(dr.GetValue(5)),
                                        QuestionLevel = QAPairQuestionLevel.Wrapping
                                    });
                                }
                            }
                        }
                    }
                    #endregion
                    #region Layout Answers
                    if (eDBSchemaVersion >= DBSchemaVersions.Ver6_5_0)
                    {
                        if (remote)
                        {
                            parameterr = "SELECT RuleID, QuestionID, AnswerID FROM NomenclatureMappingRulesToLayoutAnswers WITH (NOLOCK) WHERE VersionID = @VersionID";
                        }
                        else
                        {
                            parameterr = "SELECT RuleID, QuestionID, AnswerID FROM NomenclatureMappingRulesToLayoutAnswers WHERE VersionID = @VersionID";
                        }
                        command.CommandText = parameterr;
                        using (IDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                int ruleID = Convert.ToInt32(dr.GetValue(0));
                                NomenclatureMappingRule rule;
                                if (rulesLookup.TryGetValue(ruleID, out rule))
                                {
                                    if (rule.LayoutAnswers == null) { rule.LayoutAnswers = new QAPairList(); }
                                    // Layout answers carry only question, answer and level; no
                                    // group ID or orders are read from this table.
                                    rule.LayoutAnswers.Add(new QAPair(DBFactory.GetGUID(providerType, dr.GetValue(1)), DBFactory.GetGUID(providerType, dr.GetValue(2)))
                                    {
                                        QuestionLevel = QAPairQuestionLevel.Layout
                                    });
                                }
                            }
                        }
                        if (remote)
                        {
                            parameterr = "SELECT RuleID, GrillePatternID FROM NomenclatureMappingRulesToGrillePatterns WITH (NOLOCK) WHERE VersionID = @VersionID";
                        }
                        else
                        {
                            parameterr = "SELECT RuleID, GrillePatternID FROM NomenclatureMappingRulesToGrillePatterns WHERE VersionID = @VersionID";
                        }
                        command.CommandText = parameterr;
                        using (IDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                int ruleID = Convert.ToInt32(dr.GetValue(0));
                                NomenclatureMappingRule rule;
                                if (rulesLookup.TryGetValue(ruleID, out rule))
                                {
                                    // GrillePatternAnswer holds one value, so if several rows name
                                    // the same rule, the last row read wins. GrilleAppAnswer below
                                    // works the same way.
                                    rule.GrillePatternAnswer = Convert.ToInt32(dr.GetValue(1));
                                }
                            }
                        }
                    }
                    #endregion
                    #region Grille App Answers
                    // Grille app links are read only from Ver9_1_0, and older schemas leave
                    // GrilleAppAnswer untouched.
                    if (eDBSchemaVersion >= DBSchemaVersions.Ver9_1_0)
                    {
                        if (remote)
                        {
                            parameterr = "SELECT RuleID, GrilleAppID FROM NomenclatureMappingRulesToGrilleApps WITH (NOLOCK) WHERE VersionID = @VersionID";
                        }
                        else
                        {
                            parameterr = "SELECT RuleID, GrilleAppID FROM NomenclatureMappingRulesToGrilleApps WHERE VersionID = @VersionID";
                        }
                        command.CommandText = parameterr;
                        using (IDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                int ruleID = Convert.ToInt32(dr.GetValue(0));
                                NomenclatureMappingRule rule;
                                if (rulesLookup.TryGetValue(ruleID, out rule))
                                {
                                    rule.GrilleAppAnswer = Convert.ToInt32(dr.GetValue(1));
                                }
                            }
                        }
                    }
                    #endregion
                }
            }
            return rules;
        }

        /// <summary>
        /// Finds window sets in a version that match every question/answer pair in questionCriteria
        /// and drops those in the exclusion set. It then either only counts them or also returns
        /// name and description. matchCount equals the number of rows that pass the filter whether
        /// or not results are collected.
        /// </summary>
        internal static NomenclatureSearchResultList RunNomenclatureSearch(IDbConnection connection, bool remote, DataProviderType? providerType, int versionID, QAPairList questionCriteria, bool countOnly, out int matchCount, ClientInfo client, ZALDETIA.User.clsUser user, WebConfiguratorContext currentContext, DBSchemaVersions dbSchema, ref HashSet<int> lFilteredWindowsCache, CentralizedProductFilterRuleSet crpfRules, bool EnableTranslator, Translator Translator, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (lFilteredWindowsCache == null)
            {
                // The exclusion set is built only when the caller passes null, and is handed back
                // through ref so later calls with the same variable skip GetFilteredWindowsets.
                // For that call the connection is wrapped in OnDemandConnection.
                lFilteredWindowsCache = GetFilteredWindowsets(new OnDemandConnection(connection), providerType, client, user, currentContext, dbSchema, cache, cacheSettings, crpfRules);
            }
            // The out count starts at 0, so a search that returns no rows reports 0.
            matchCount = 0;

            NomenclatureSearchResultList results = new NomenclatureSearchResultList();
            using (IDbCommand command = connection.CreateCommand())
            {
                DBFactory.AddParameterInt32(command, "@VID", versionID);

                string providerOptions = remote ? " WITH (NOLOCK)" : string.Empty;
                string windowNamesColumns = string.Empty;
                string windowNamesJoins = string.Empty;
                // Count-only mode selects just the ID and skips ordering, since the rows are only
                // tallied.
                string resultColumns = countOnly ? " ws.WindowSetID" : " ws.WindowSetID, ws.Name, vws.ProductDescription";
                string resultOrder = countOnly ? string.Empty : " order by ws.Name";

                // The initial capacity is only a size estimate: 250 for fixed text plus 230 per
                // criterion plus the column and order lengths. With two criteria that gives 710
                // plus those lengths.
                StringBuilder SearchClause = new StringBuilder(250 + questionCriteria.Count * 230 + windowNamesColumns.Length + windowNamesJoins.Length + resultColumns.Length + resultOrder.Length);
                SearchClause.Append("select").Append(windowNamesColumns).Append(resultColumns).Append(" from WindowSets ws").AppendLine(providerOptions);
                SearchClause.Append(" inner join NomenclatureVersionsToWindowSets vws").Append(providerOptions).AppendLine(" on ws.WindowSetID = vws.WindowSetID");
                SearchClause.Append(" where vws.VersionID = @VID"); //use attribute criteria
                // Each criterion adds an AND-ed IN subquery with its own alias and parameters, so
                // a window set must match all pairs. For n = 1 the alias is naws1 with parameters
                // @Q1 and @A1. With no criteria, every window set of the version is returned.
                for (int n = 0; n < questionCriteria.Count; n++)
                {
                    QAPair nomenclatureAttribute = questionCriteria[n];
                    string index = n.ToString();
                    string alias = "naws" + index;
                    string qPName = "@Q" + index;
                    string aPName = "@A" + index;
                    DBFactory.AddParameterGuid(command, qPName, nomenclatureAttribute.QuestionID, providerType);
                    DBFactory.AddParameterGuid(command, aPName, nomenclatureAttribute.AnswerID, providerType);
                    SearchClause.AppendLine();
                    // Parameter names and aliases are unique per index, so the same question can
                    // appear in several criteria without clashing.
                    SearchClause.Append(" and ws.WindowSetID in (");
                    SearchClause.Append("select ").Append(alias).Append(".WindowSetID");
                    SearchClause.Append(" from NomenclatureAnswersToWindowSets ").Append(alias).Append(providerOptions);
                    SearchClause.Append(" where ").Append(alias).Append(".VersionID = @VID");
                    SearchClause.Append(" and ").Append(alias).Append(".NomenclatureQuestionID = ").Append(qPName);
                    SearchClause.Append(" and ").Append(alias).Append(".NomenclatureAnswerID = ").Append(aPName);
                    SearchClause.Append(')');
                }
                // The order clause follows the last subquery and is empty in count-only mode.
                SearchClause.AppendLine().Append(resultOrder).Append(windowNamesJoins);

                command.CommandText = SearchClause.ToString();
                using (IDataReader dr = command.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        var windowSetID = Convert.ToInt32(dr[0]);
                        // Window sets in the exclusion set are skipped before counting, so they
                        // affect neither matchCount nor results.
                        if (!lFilteredWindowsCache.Contains(windowSetID))
                        {
                            matchCount++;
                            if (!countOnly) //getting results
                            {
                                // Names are translated under the window set ID as key.
                                // Descriptions use version and window set joined by an underscore,
                                // so version 12 and window set 345 give the key 12_345. A null
                                // description stays null and is not translated.
                                results.Add(new NomenclatureSearchResult()
                                {
                                    WindowSetID = windowSetID,
                                    WindowSetName = Translate(dr.GetString(1), TranslationTables.NomenclatureWindowNames, windowSetID.ToString(), "Name", EnableTranslator, Translator),
                                    Description = dr.IsDBNull(2) ? null : Translate(dr.GetString(2), TranslationTables.VersionProductDescriptions, string.Format("{0}_{1}", versionID, windowSetID), "ProductDescription", EnableTranslator, Translator)
                                });
                            }
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Takes the versions effective on or before the given version's EffectiveFrom, using the
        /// inclusive match. Returns the first one whose nomenclature backend name matches, or null
        /// if none does.
        /// </summary>
        private static NomenclatureVersion GetNomenclatureVersionForBackendName(IDbConnection connection, bool remote, DBSchemaVersions schemaVersion, NomenclatureVersion nomenclatureVersion)
        {
            return GetEffectiveNomenclatureVersions(connection, remote, schemaVersion, nomenclatureVersion.EffectiveFrom, true)
                .FirstOrDefault(o => o.NomenclatureBackendName == nomenclatureVersion.NomenclatureBackendName);
        }

        /// <summary>
        /// Resolves a version to the ID of the row carrying the matched version backend name, but
        /// only if that version has at least one row in NomenclatureAnswersToWindowSets. Returns 0
        /// when no effective version matches, no row qualifies, or the ID is null.
        /// </summary>
        internal static int GetNomenclatureVersionID(IDbConnection connection, bool remote, DBSchemaVersions schemaVersion, NomenclatureVersion nomenclatureVersion)
        {
            NomenclatureVersion versionForBackendName = GetNomenclatureVersionForBackendName(connection, remote, schemaVersion, nomenclatureVersion);
            if (versionForBackendName != null)
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    // The backend name is passed as an ANSI string parameter sized 50.
                    DBFactory.AddParameterAnsiString(command, "@BackendName", versionForBackendName.VersionBackendName, 50, false);
                    string parameterr;
                    if (remote)
                    {
                        parameterr = "SELECT nv.ID FROM NomenclatureVersions nv WITH (NOLOCK) WHERE BackendName = @BackendName AND EXISTS (SELECT 1 FROM NomenclatureAnswersToWindowSets naws WITH (NOLOCK) WHERE naws.VersionID = nv.ID)";
                    }
                    else
                    {
                        parameterr = "SELECT nv.ID FROM NomenclatureVersions nv WHERE BackendName = @BackendName AND EXISTS (SELECT 1 FROM NomenclatureAnswersToWindowSets naws WHERE naws.VersionID = nv.ID)";
                    }
                    command.CommandText = parameterr;
                    // ExecuteScalar gives the first column of the first row, or null when there
                    // are no rows. With several qualifying versions, only the first returned ID is
                    // used.
                    object versionIDResult = command.ExecuteScalar();
                    if (versionIDResult != null && versionIDResult != DBNull.Value)
                    {
                        return Convert.ToInt32(versionIDResult);
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Returns true when at least one link row exists for this window set and version; only the
        /// first row is read.
        /// </summary>
        internal static bool DoesNomenclatureVersionsToWindowSetsContainWSID(IDbConnection connection, bool remote, int versionID, int wsid)
        {
            bool found = false;
            using (IDbCommand command = connection.CreateCommand())
            {
                DBFactory.AddParameterInt32(command, "@WSID", wsid);
                DBFactory.AddParameterInt32(command, "@VersionID", versionID);
                string parameterr;
                if (remote)
                {
                    parameterr = "SELECT 1 FROM NomenclatureVersionsToWindowSets WITH (NOLOCK) WHERE WindowSetID = @WSID AND VersionID = @VersionID";
                }
                else
                {
                    parameterr = "SELECT 1 FROM NomenclatureVersionsToWindowSets WHERE WindowSetID = @WSID AND VersionID = @VersionID";
                }
                command.CommandText = parameterr;
                using (IDataReader dr = command.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        found = true;
                    }
                }
            }
            return found;
        }

        /// <summary>
        /// Lists the distinct backend names of nomenclatures that own any version linked to the
        /// window set. An unknown window set yields an empty list.
        /// </summary>
        internal static List<string> GetNomenclatureBackendNamesForWindowSet(IDbConnection connection, bool remote, int wsid)
        {
            List<string> foundBackrendNames = new List<string>();
            using (IDbCommand command = connection.CreateCommand())
            {
                DBFactory.AddParameterInt32(command, "@WSID", wsid);
                string parameterr;
                if (remote)
                {
                    parameterr = "SELECT DISTINCT n.BackendName FROM NomenclatureVersions nv WITH (NOLOCK) INNER JOIN Nomenclatures n WITH (NOLOCK) on nv.NomenclatureID = n.ID WHERE nv.ID IN (SELECT nv2ws.VersionID FROM NomenclatureVersionsToWindowSets nv2ws WITH (NOLOCK) WHERE nv2ws.WindowSetID = @WSID)";
                }
                else
                {
                    parameterr = "SELECT DISTINCT n.BackendName FROM NomenclatureVersions nv INNER JOIN Nomenclatures n on nv.NomenclatureID = n.ID WHERE nv.ID IN (SELECT nv2ws.VersionID FROM NomenclatureVersionsToWindowSets nv2ws WHERE nv2ws.WindowSetID = @WSID)";
                }
                command.CommandText = parameterr;
                using (IDataReader dr = command.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        foundBackrendNames.Add(dr[0].ToString());
                    }
                }
            }
            return foundBackrendNames;
        }

        /// <summary>
        /// For each nomenclature, returns the version with the latest EffectiveFrom not after the
        /// cutoff. When matchingNomenclatureEffectiveFrom is true, the cutoff is effectiveDate
        /// itself, inclusive. Otherwise it is effectiveDate plus one day, exclusive, so a midnight
        /// effectiveDate takes in versions starting at any time that day. A nomenclature with no
        /// version before the cutoff gets a null max and drops out. If two versions share the
        /// latest EffectiveFrom, both are returned.
        /// </summary>
        internal static NomenclatureVersionList GetEffectiveNomenclatureVersions(IDbConnection connection, bool remote, DBSchemaVersions schemaVersion, DateTime effectiveDate, bool matchingNomenclatureEffectiveFrom)
        {
            NomenclatureVersionList selectedVersions = new NomenclatureVersionList();
            using (IDbCommand command = connection.CreateCommand())
            {
                if (!matchingNomenclatureEffectiveFrom)
                {
                    // The day is added before the parameter is created, so @EffDt carries the
                    // shifted value.
                    effectiveDate = effectiveDate.AddDays(1.0);
                }
                DBFactory.AddParameterDate(command, "@EffDt", effectiveDate);
                var providerOptions = remote ? " WITH (NOLOCK)" : string.Empty;
                // Initial capacity only; the query text may grow past it.
                var sb = new StringBuilder(250 + 277);
                sb.Append("select nv.BackendName, nv.DisplayName, ws.WindowSetID, ws.DISPNAME, n.ID, n.BackendName, nv.EffectiveFrom");
                if (HasNomenclatureRole(schemaVersion))
                {
                    sb.Append(", n.NomenclatureRole");
                }
                if (schemaVersion >= DBSchemaVersions.Ver8_9_0)
                {
                    sb.Append(", n.RootNodeID ");
                }
                sb.AppendLine();
                sb.Append("from (Nomenclatures n").AppendLine(providerOptions);
                sb.Append("inner join NomenclatureVersions nv").AppendLine(providerOptions);
                sb.AppendLine("on n.ID = nv.NomenclatureID)");
                // The left join keeps nomenclatures without a window set, whose WindowSetID and
                // display name then stay unset in the result.
                sb.Append("left join WindowSets ws").AppendLine(providerOptions);
                sb.AppendLine("on n.WindowSetID = ws.WindowSetID");
                // The correlated subquery picks, per nomenclature, the newest EffectiveFrom within
                // the cutoff, and the outer condition keeps only version rows with exactly that
                // date.
                sb.AppendLine("where nv.EffectiveFrom = (");
                sb.AppendLine("  select max(nv2.EffectiveFrom)");
                sb.Append("  from NomenclatureVersions nv2").AppendLine(providerOptions);
                sb.AppendLine("  where nv2.NomenclatureID = nv.NomenclatureID");
                if (matchingNomenclatureEffectiveFrom)
                {
                    sb.AppendLine("  and nv2.EffectiveFrom <= @EffDt");
                }
                else
                {
                    sb.AppendLine("  and nv2.EffectiveFrom < @EffDt");
                }
                sb.AppendLine(")");
                command.CommandText = sb.ToString();
                using (IDataReader dr = command.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        var nomVer = new NomenclatureVersion();
                        nomVer.VersionBackendName = dr.GetString(0);
                        nomVer.VersionDisplayName = dr.GetString(1);
                        if (!dr.IsDBNull(2)) nomVer.WindowSetID = Convert.ToInt32(dr[2]);
                        if (!dr.IsDBNull(3)) nomVer.WindowSetDisplayName = dr.GetString(3);
                        nomVer.NomenclatureID = Convert.ToInt32(dr[4]);
                        nomVer.NomenclatureBackendName = dr.GetString(5);
                        nomVer.EffectiveFrom = Convert.ToDateTime(dr[6]);
                        // Optional columns are read by ordinal, role at 7 and RootNodeID at 8,
                        // matching the order they were appended. Null values leave those
                        // properties at their defaults.
                        if (HasNomenclatureRole(schemaVersion) && !dr.IsDBNull(7))
                        {
                            nomVer.Role = (NomenclatureRoles)Convert.ToInt32(dr[7]);
                        }
                        if (schemaVersion >= DBSchemaVersions.Ver8_9_0 && !dr.IsDBNull(8))
                        {
                            nomVer.RootNodeID = Convert.ToInt32(dr[8]);
                        }
                        selectedVersions.Add(nomVer);
                    }
                }
            }
            return selectedVersions;
        }

        /// <summary>
        /// Maps each tree node of the version named backendName to its answers grouped by question.
        /// Relies on the ORDER BY TreeNodeID, QuestionID, so rows for one node and one question
        /// arrive together and a new group starts whenever either changes. For rows (5,Q1,A1),
        /// (5,Q1,A2), (5,Q2,A3), (7,Q1,A4), the result is 5 → [[A1, A2], [A3]] and 7 → [[A4]].
        /// </summary>
        internal static System.Collections.Generic.Dictionary<int, NomenclatureTreeNodeAnswerGroups> GetTreeNodesToAnswerIDsForVersion(string backendName, IDbConnection connection, DataProviderType? providerType = null)
        {
            var result = new System.Collections.Generic.Dictionary<int, NomenclatureTreeNodeAnswerGroups>();
            using (IDbCommand command = connection.CreateCommand())
            {
                // The join to NomenclatureQuestionsToAnswers for the same version supplies each
                // answer's question. Answers without such a row are left out.
                string commandText = "SELECT NTNTA.TreeNodeID, NQTA.QuestionID, NTNTA.AnswerID FROM ((NomenclatureTreeNodesToAnswers NTNTA INNER JOIN NomenclatureVersions NV ON NV.ID = NTNTA.VersionID) INNER JOIN Nomenclatures N ON N.ID = NV.NomenclatureID) INNER JOIN NomenclatureQuestionsToAnswers NQTA ON NQTA.AnswerID = NTNTA.AnswerID WHERE NV.BackendName = @BackendName AND NQTA.VersionID = NV.ID ORDER BY NTNTA.TreeNodeID, NQTA.QuestionID";
                command.CommandText = commandText;
                IDbDataParameter versionBackendNameParameter = command.CreateParameter();
                versionBackendNameParameter.ParameterName = "@BackendName";
                versionBackendNameParameter.DbType = DbType.String;
                versionBackendNameParameter.Value = backendName;
                command.Parameters.Add(versionBackendNameParameter);
                using (IDataReader dr = command.ExecuteReader())
                {
                    // -1 marks that no tree node has been seen yet, so the first row starts a new
                    // node.
                    int oldTreeNodeID = -1;
                    var oldQuestionID = Guid.Empty;
                    NomenclatureTreeNodeAnswerGroups treeNodeAnswers = null;
                    NomenclatureTreeNodeAnswers questionAnswerGroup = null;
                    while (dr.Read())
                    {
                        var treeNodeID = Convert.ToInt32(dr["TreeNodeID"]);
                        if (oldTreeNodeID != treeNodeID)
                        {
                            oldTreeNodeID = treeNodeID;
                            treeNodeAnswers = new NomenclatureTreeNodeAnswerGroups();
                            // Dictionary.Add would throw on a repeated node ID. The sort keeps
                            // each node's rows contiguous, so each ID is added once.
                            result.Add(oldTreeNodeID, treeNodeAnswers);
                            // Resetting the question marker makes the first question under a new
                            // node start a new group, even when it equals the previous node's last
                            // question. In the example, Q1 under node 7 gets its own group.
                            oldQuestionID = Guid.Empty;
                        }
                        Guid questionID = DBFactory.GetGUID(providerType, dr["QuestionID"]);
                        if (questionID != oldQuestionID)
                        {
                            oldQuestionID = questionID;
                            questionAnswerGroup = new NomenclatureTreeNodeAnswers();
                            treeNodeAnswers.Add(questionAnswerGroup);
                        }
                        var answerID = DBFactory.GetGUID(providerType, dr["AnswerID"]);
                        questionAnswerGroup.Add(answerID);
                    }
                }
            }
            return result;
        }
    }
}
