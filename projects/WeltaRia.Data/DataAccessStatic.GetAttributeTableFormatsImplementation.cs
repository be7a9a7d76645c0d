/*
 * Reads product-configuration data from the database: per-group attribute table formats, attribute
 * values, window sets hidden by product filters, entry door slab definitions and slab glass offset
 * groups. Most lookups first check the schema version and return an empty or null result on older
 * schemas. They then build SQL text whose table, lock hint and filters depend on that version, on
 * the stored table format and on whether a local data provider type is given. The format map feeds
 * LookupAttributesImplementation, which uses it to pick the Attributes or AttributesN table and
 * the parameter encoding. Slab definitions are loaded in three result sets, definitions first and
 * their question/answer pairings after, then matched against the unit's visible slab answers, with
 * RunCachedLookup holding results under keys built from the lookup inputs.
 */
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;
using ZALDETIA.User;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Get Attribute Table Format

        /// <summary>
        ///     Get a mapping between group IDs and attribute format for attributes table whose name is determined via the parameter of
        ///     attributesTableType.
        /// </summary>
        /// <param name="connection">CS Server connection</param>
        /// <param name="attributesTableType">Allows caller to specify which database table getting queried - either Attributes or AttrPricing.</param>
        /// <param name="schemaVersion">The current database schema version.</param>
        /// <returns>
        ///     Dictionary mapping of GroupID -> AttributesFormat.
        /// </returns>
        internal static Dictionary<int, AttributesTableFormat> GetAttributeTableFormatsImplementation(IDbConnection connection, AttributesTableType attributesTableType, DBSchemaVersions schemaVersion)
        {
            Dictionary<int, AttributesTableFormat> results = new Dictionary<int, AttributesTableFormat>();
            // Schemas before 1.0.3 get an empty map, because no query is run.
            if (schemaVersion >= DBSchemaVersions.Version_1_0_3)
            {
                string sql = string.Empty;
                if (attributesTableType == AttributesTableType.Attributes)
                {
                    sql = "SELECT GroupID, AttributesFormat FROM AttributesGroup";
                }
                else if (attributesTableType == AttributesTableType.AttrPricing)
                {
                    sql = "SELECT GroupID, AttributesFormat FROM AttrPricingGroup";
                }

                // sql stays empty for any table type other than Attributes or AttrPricing, so the
                // query is skipped and an empty map is returned.
                if (!string.IsNullOrWhiteSpace(sql))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = sql;
                        using (IDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Convert.ToInt32 throws if GroupID is NULL, so every row must
                                // carry a group id.
                                int groupId = Convert.ToInt32(reader["GroupID"]);
                                // A NULL AttributesFormat column counts as Version1. Otherwise the
                                // stored integer is cast straight to the enum, so a number with no
                                // named member still passes through.
                                AttributesTableFormat format = AttributesTableFormat.Version1;
                                if (reader["AttributesFormat"] != DBNull.Value)
                                {
                                    format = (AttributesTableFormat)Convert.ToInt32(reader["AttributesFormat"]);
                                }

                                // Dictionary.Add throws ArgumentException if the query returns the
                                // same GroupID twice.
                                results.Add(groupId, format);
                            }
                        }
                    }
                }
            }

            return results;
        }

        internal static AttributesTableFormat GetAttributeTableFormat(IDbConnection connection, AttributesTableType attributesTableType, int groupId, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Any group absent from the map returned by GetAttributeTableFormats falls back to
            // Version1, so callers always get a format.
            if (!GetAttributeTableFormats(connection, attributesTableType, schemaVersion, cache, cacheSettings).TryGetValue(groupId, out var format))
            {
                format = AttributesTableFormat.Version1;
            }

            return format;
        }

        #endregion
        #region Get Attribute Value

        internal static string LookupAttributesImplementation(IDbConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, string attr1, string attr2, string attr3, int groupId, DateTime effectiveDate, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // A null provider type marks the non-local path. That path gets the NOLOCK hint and
            // exact attr2/attr3 matching, while a local provider type also accepts a single-space
            // column value for an empty attribute.
            var notServerSDK = !localDataProviderType.HasValue;

            string value = string.Empty;
            using (var cmd = connection.CreateCommand())
            {
                // The format decides the table name, the parameter encoding and whether the
                // effective date filter applies, so it must be known before the SQL is assembled.
                AttributesTableFormat format = GetAttributeTableFormat(connection, AttributesTableType.Attributes, groupId, schemaVersion, cache, cacheSettings);
                // {0} receives the table name and {1} the lock hint through string.Format below;
                // the attribute values themselves are always bound as parameters.
                string sql = "SELECT attrvalue FROM {0} {1} WHERE groupId = @groupId AND attr1 = @attr1 ";
                // Example: with a local provider and attr2 null, the clause becomes (attr2 =
                // @attr2 OR attr2 = ' ') and @attr2 is bound to an empty string, so rows holding
                // either an empty value or one space match.
                if (!notServerSDK && string.IsNullOrEmpty(attr2))
                {
                    sql += "AND (attr2 = @attr2 OR attr2 = ' ') ";
                }
                else
                {
                    sql += "AND attr2 = @attr2 ";
                }

                if (!notServerSDK && string.IsNullOrEmpty(attr3))
                {
                    sql += "AND (attr3 = @attr3 OR attr3 = ' ') ";
                }
                else
                {
                    sql += "AND attr3 = @attr3 ";
                }

                // Only Version1 tables on schema 1.0.2 or later filter by date. Rows with no
                // EffectiveDate always qualify, and the descending order puts the latest dated row
                // on or before effectiveDate ahead of earlier ones.
                if (schemaVersion >= DBSchemaVersions.Version_1_0_2 && format == AttributesTableFormat.Version1)
                {
                    sql += " AND (EffectiveDate <= @effectiveDate or EffectiveDate is null) ";
                    sql += " ORDER BY EffectiveDate DESC";
                }

                // Example: Version2 on the non-local path yields SELECT attrvalue FROM AttributesN
                // with (NOLOCK) WHERE groupId = @groupId AND ...
                var attrbuteWithNoLock = notServerSDK ? "with (NOLOCK)" : string.Empty;
                string attributeTable;
                if (format == AttributesTableFormat.Version2)
                {
                    attributeTable = "AttributesN";
                }
                else
                {
                    attributeTable = "Attributes";
                }

                sql = string.Format(sql, attributeTable, attrbuteWithNoLock);

                cmd.CommandText = sql;
                cmd.CommandType = CommandType.Text;
                DBFactory.AddParameterInt32(cmd, "@groupId", groupId);
                // Version2 binds Unicode parameters and Version1 binds ANSI ones. Both pass a size
                // of 254 and turn null attributes into empty strings.
                if (format == AttributesTableFormat.Version2)
                {
                    //New format use unicode string to support multiple languages
                    DBFactory.AddParameterUnicodeString(cmd, "@attr1", attr1 ?? string.Empty, 254, false);
                    DBFactory.AddParameterUnicodeString(cmd, "@attr2", attr2 ?? string.Empty, 254, false);
                    DBFactory.AddParameterUnicodeString(cmd, "@attr3", attr3 ?? string.Empty, 254, false);
                }
                else
                {
                    //use ansi string to be backward compatible
                    DBFactory.AddParameterAnsiString(cmd, "@attr1", attr1 ?? string.Empty, 254, false);
                    DBFactory.AddParameterAnsiString(cmd, "@attr2", attr2 ?? string.Empty, 254, false);
                    DBFactory.AddParameterAnsiString(cmd, "@attr3", attr3 ?? string.Empty, 254, false);
                    // Mirrors the schema check that added the effective date clause; Version2
                    // queries have no date clause and bind no date.
                    if (schemaVersion >= DBSchemaVersions.Version_1_0_2)
                    {
                        DBFactory.AddParameterDate(cmd, "@effectiveDate", effectiveDate);
                    }
                }

                // ExecuteScalar returns the first column of the first row, which under the date
                // ordering is the latest qualifying value. If there is no row or the value is
                // NULL, the result stays an empty string.
                object attrValue = cmd.ExecuteScalar();
                if (attrValue != null && attrValue != DBNull.Value)
                {
                    value = attrValue.ToString();
                }
            }

            return value;
        }

        #endregion Get Attribute Value

        #region Centralized Product Filtering

        /// <summary>
        ///     Return set of window set ids that should be hidden by product filtering
        /// </summary>
        internal static HashSet<int> GetFilteredWindowsets(OnDemandConnection connection, DataProviderType? localDataProviderType, ClientInfo client, clsUser user, WebConfiguratorContext currentContext, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, CentralizedProductFilterRuleSet cpfRuleSet)
        {
            // Schemas before 4.1.4 get an empty set, so nothing is hidden.
            HashSet<int> windowSetsHiddenByProductFilters = new HashSet<int>();

            if (schemaVersion >= DBSchemaVersions.Version_4_1_4)
            {
                // The base set comes from the product filter rows in ProductFiltersToWindowSets,
                // read through their WindowSetID column.
                windowSetsHiddenByProductFilters = GetRecordsHiddenByProductFilters(client, user, currentContext, connection, schemaVersion, localDataProviderType, cache, cacheSettings, "ProductFiltersToWindowSets", "WindowSetID");
                #region CPFR Filtering
                // Centralized rule results override the base set per key: ShowAsAvailable removes
                // an id and ShowAsHidden adds one, while any other filtering type leaves it
                // unchanged. Example: base set {3, 8} with rule results 8 → ShowAsAvailable and 12
                // → ShowAsHidden ends as {3, 12}.
                foreach (var seriesFilteringType in FilterOutSeriesWindowSeriesByCPFR(connection, localDataProviderType, cpfRuleSet))
                {
                    if (windowSetsHiddenByProductFilters.Contains(seriesFilteringType.Key) && (seriesFilteringType.Value == FilteringTypes.ShowAsAvailable))
                    {
                        windowSetsHiddenByProductFilters.Remove(seriesFilteringType.Key);
                    }
                    else if (!windowSetsHiddenByProductFilters.Contains(seriesFilteringType.Key) && seriesFilteringType.Value == FilteringTypes.ShowAsHidden)
                    {
                        windowSetsHiddenByProductFilters.Add(seriesFilteringType.Key);
                    }
                }
                #endregion
            }

            return windowSetsHiddenByProductFilters;
        }

        #endregion

        #region Entry Door Slab Definitions

        /// <summary>
        ///     Attempt to find the specified slab definition.
        /// </summary>
        internal static EntryDoorSlabDefinition GetEntryDoorSlabDefinition(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, EntryDoorSlabDefinitionLookupParameters parameters, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // A missing unit or a schema older than 3.7.3 yields null rather than an exception;
            // only a supplied parameters object tied to a different entry door group throws.
            if (unit == null) { return null; }
            if (schemaVersion < DBSchemaVersions.Version_3_7_3) { return null; }
            if (parameters != null && parameters.GroupId != unit.EntryDoorGroupID)
            {
                throw new ArgumentException("The EntryDoorSlabDefinitionLookupParameters.GroupId property must match the AWindow.EntryDoorGroupID property.");
            }

            //Get the slab defintion parameters
            if (parameters == null)
            {
                // Without caller parameters they are built from the unit, with the group size type
                // read from the database for the unit's entry door group.
                parameters = new EntryDoorSlabDefinitionLookupParameters
                {
                    GroupId = unit.EntryDoorGroupID,
                    GroupSizeType = DataAccessStatic.GetEntryDoorGroupSizeType(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings)
                };
                if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
                {
                    Dimension callWidth = unit.Dimensions.FindByType(MeasurementTypes.EntryDoor2DLookupX);
                    Dimension callHeight = unit.Dimensions.FindByType(MeasurementTypes.EntryDoor2DLookupY);
                    // Both lookup dimensions must exist, be visible and have an answer; otherwise
                    // no call size can be resolved and the method returns null.
                    if (callWidth == null || !callWidth.Visible || callWidth.CurrentAnswer == null ||
                        callHeight == null || !callHeight.Visible || callHeight.CurrentAnswer == null)
                    {
                        return null;
                    }

                    //Call size dimensions need to be looked up.
                    parameters.CallWidth = unit.GetCallSizeAnswer(MeasurementTypes.EntryDoor2DLookupX, callWidth.CurrentAnswerBackendName);
                    // Answers are resolved from each dimension's backend answer name, and the
                    // check below returns null if either resolved answer is null.
                    parameters.CallHeight = unit.GetCallSizeAnswer(MeasurementTypes.EntryDoor2DLookupY, callHeight.CurrentAnswerBackendName);
                }
            }
            // Applies to supplied parameters as well as built ones: a call-size lookup missing
            // either answer yields null before any query runs.
            if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
            {
                if (parameters.CallWidth == null || parameters.CallHeight == null)
                {
                    return null;
                }
            }

            //Get the current Slab question/answers
            QuestionList slabQuestions = GetEntryDoorQuestions(connection, localDataProviderType, schemaVersion, unit, EntryDoorQuestionCategories.SlabVisibilityQuestions, cache, cacheSettings);
            // Each visible slab question becomes a question/answer pair. An unanswered question
            // uses Guid.Empty as its answer id, so a stored pair must carry that same id to match
            // it.
            var slabQA = slabQuestions.Cast<Question>().Where(q => q.Visible).Select(q => new GenericQuestionToAnswer(q.QuestionID, q.CurrentAnswer != null ? q.CurrentAnswer.ID : Guid.Empty)).ToList();

            // The cache key combines the method name, parameters.GetKey() and the hash codes of
            // the visible pairs, so the cached match varies with the current slab answers. The
            // candidate list itself is cached separately by GetEntryDoorSlabDefinitions without
            // the answers.
            EntryDoorSlabDefinition result = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate
                , string.Join(KeySeparator, new string[]
                            {
                                "GetEntryDoorSlabDefinition",
                                parameters.GetKey(),
                                string.Join(KeySeparator, slabQA.Select(qa => qa.GetHashCode().ToString()))
                            }),
                () =>
                {
                    EntryDoorSlabDefinition entryDoorSlabDefinition = null;
                    EntryDoorSlabDefinitionList entryDoorSlabDefinitions = DataAccessStatic.GetEntryDoorSlabDefinitions(connection, localDataProviderType, schemaVersion, parameters, cache, cacheSettings);
                    if (entryDoorSlabDefinitions != null)
                    {
                        // A definition matches when it has exactly as many pairs as the unit and
                        // each of its pairs is among the unit's, compared with Contains. Example:
                        // unit pairs {(Q1,A1),(Q2,A2)} match a definition with those same two
                        // pairs but not one holding only (Q1,A1). The first match in list order
                        // wins.
                        entryDoorSlabDefinition = entryDoorSlabDefinitions.Where(sd => sd.QuestionsAnswers.Count == slabQA.Count && sd.QuestionsAnswers.All(qa => slabQA.Contains(qa))).FirstOrDefault();
                    }
                    // A new empty definition stands for no match, giving the cache a non-null
                    // value to store; any result with an ID of zero or less is then reported to
                    // the caller as null.
                    return entryDoorSlabDefinition ?? new EntryDoorSlabDefinition();
                });

            //Return null if no slab definition was found.
            if (result.ID <= 0) { return null; }

            return result;
        }

        /// <summary>
        /// Get a list of slab definitions that could be used with the specified door.
        /// </summary>
        /// <remarks>Does not evaluate the current answers to the slab visibility questions.</remarks>
        internal static EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, EntryDoorSlabDefinitionLookupParameters parameters, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Uses the same guards as the single-definition lookup: null parameters, schemas
            // before 3.7.3 and call-size lookups lacking either answer all return null without
            // querying.
            if (parameters == null) { return null; }
            if (schemaVersion < DBSchemaVersions.Version_3_7_3) { return null; }

            //Argument validation
            if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
            {
                if (parameters.CallWidth == null || parameters.CallHeight == null)
                {
                    return null;
                }
            }

            // Cached by method name and parameters.GetKey() only. Slab answers are not evaluated
            // here, so one list serves every answer state of the same door parameters.
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate
                , string.Join(KeySeparator, new string[]
                            {
                                "GetEntryDoorSlabDefinitions",
                                parameters.GetKey()
                            })
                , () =>
                {
                    // Runs only on a cache miss and calls the private overload that queries the
                    // database.
                    return GetEntryDoorSlabDefinitions(connection, localDataProviderType, schemaVersion, parameters);
                });
        }

        /// <summary>
        /// Builds three queries that share one WHERE clause: the slab definitions, their glass
        /// question/answer pairs and their slab question/answer pairs. The last two are joined back
        /// to EntryDoorSlabDefinitions so they cover the same definitions.
        /// </summary>
        private static EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, EntryDoorSlabDefinitionLookupParameters parameters)
        {
            //Results
            EntryDoorSlabDefinitionList results = new EntryDoorSlabDefinitionList();

            StringBuilder baseSql = new StringBuilder();
            baseSql.Append("SELECT ID, Name, ImageFileName FROM EntryDoorSlabDefinitions SD");
            baseSql.AppendWithNoLock(localDataProviderType);
            baseSql.AppendLine();

            // Before schema 4.6, definitions are chosen by call width and height alone. From 4.6
            // on they are chosen by group id, with the call size filter added only for CallSize
            // groups.
            StringBuilder whereClauseBuilder = new StringBuilder("WHERE ");
            if (schemaVersion < DBSchemaVersions.Version_4_6)
            {
                whereClauseBuilder.AppendLine("SD.CallWidth = @CallWidthId AND SD.CallHeight = @CallHeightId");
            }
            else
            {
                whereClauseBuilder.Append("SD.GroupID = @GroupID");
                if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
                {
                    whereClauseBuilder.Append(" AND SD.CallWidth = @CallWidthId AND SD.CallHeight = @CallHeightId");
                }
            }
            // whereClauseBuilder is reused verbatim by the glass and answer queries, so any change
            // to the filter reaches all three.
            baseSql.AppendLine(whereClauseBuilder.ToString());

            //Slab/Glass questions/answers
            StringBuilder glassBaseSql = new StringBuilder("SELECT STG.SlabDefinitionID, STG.GlassQuestionID, STG.GlassAnswerID FROM EntryDoorSlabDefinitionToGlass STG");
            StringBuilder slabBaseSql = new StringBuilder("SELECT STA.SlabDefinitionID, STA.QuestionID, STA.AnswerID FROM EntryDoorSlabDefinitionToAnswer STA");
            glassBaseSql.AppendWithNoLock(localDataProviderType);
            slabBaseSql.AppendWithNoLock(localDataProviderType);

            glassBaseSql.AppendLine();
            glassBaseSql.Append("INNER JOIN EntryDoorSlabDefinitions SD").AppendWithNoLock(localDataProviderType).AppendLine(" ON SD.ID = STG.SlabDefinitionID");
            glassBaseSql.AppendLine(whereClauseBuilder.ToString());

            slabBaseSql.AppendLine();
            slabBaseSql.Append("INNER JOIN EntryDoorSlabDefinitions SD").AppendWithNoLock(localDataProviderType).AppendLine(" ON SD.ID = STA.SlabDefinitionID");
            slabBaseSql.AppendLine(whereClauseBuilder.ToString());

            using (var command = connection.Connection.CreateCommand())
            {
                // Call size ids are bound only for CallSize groups, while @GroupID is always
                // bound.
                if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
                {
                    DBFactory.AddParameterGuid(command, "@CallWidthId", parameters.CallWidth.ID, localDataProviderType);
                    DBFactory.AddParameterGuid(command, "@CallHeightId", parameters.CallHeight.ID, localDataProviderType);
                }
                DBFactory.AddParameterInt32(command, "@GroupID", parameters.GroupId);

                // The OleDb path runs the three queries one after another on the same command,
                // each with its own reader. Other providers send them as one batch joined by ";\n"
                // and step through the result sets with NextResult.
                if (localDataProviderType == DataProviderType.OleDb)
                {
                    // Order matters: definitions are read in case 0 before the pairing queries,
                    // because the pairing readers attach rows only to definitions already in
                    // results.
                    for (int queryCount = 0; queryCount < 3; queryCount++)
                    {
                        switch (queryCount)
                        {
                            case 0:
                                //Load all of the Entry Door Slab Definitions
                                command.CommandText = baseSql.ToString();
                                using (var reader = command.ExecuteReader())
                                {
                                    EntryDoorSlabDefinitionRead(reader, results, parameters);
                                }
                                break;
                            case 1:
                                //Read the Glass Question to Answer pairings.
                                command.CommandText = glassBaseSql.ToString();
                                using (var reader = command.ExecuteReader())
                                {
                                    EntryDoorSlabDefinitionToGlassRead(reader, results, localDataProviderType);
                                }
                                break;
                            case 2:
                                //Read the Question to Answer pairings.
                                command.CommandText = slabBaseSql.ToString();
                                using (var reader = command.ExecuteReader())
                                {
                                    EntryDoorSlabDefinitionToAnswerRead(reader, results, localDataProviderType);
                                }
                                break;
                        }
                    }
                }
                else
                {
                    // If the batch returns fewer result sets, NextResult returns false and the
                    // missing pairings are not read.
                    command.CommandText = string.Join(";\n", new string[] { baseSql.ToString(), glassBaseSql.ToString(), slabBaseSql.ToString() });
                    using (var reader = command.ExecuteReader())
                    {
                        //Load all of the Entry Door Slab Definitions
                        EntryDoorSlabDefinitionRead(reader, results, parameters);

                        if (reader.NextResult())
                        {
                            //Read the Glass Question to Answer pairings.
                            EntryDoorSlabDefinitionToGlassRead(reader, results, localDataProviderType);
                        }

                        if (reader.NextResult())
                        {
                            //Read the Question to Answer pairings.
                            EntryDoorSlabDefinitionToAnswerRead(reader, results, localDataProviderType);
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Create slab definition objects from the specified reader and add them to the results collection
        /// </summary>
        private static void EntryDoorSlabDefinitionRead(IDataReader reader, EntryDoorSlabDefinitionList results, EntryDoorSlabDefinitionLookupParameters parameters)
        {
            // Each row yields a new definition. Name and ImageFileName become empty strings for
            // NULL columns, because DBNull.ToString returns an empty string.
            EntryDoorSlabDefinition slabDef = null;
            while (reader.Read())
            {
                slabDef = new EntryDoorSlabDefinition
                {
                    ID = Convert.ToInt32(reader["ID"]),
                    Name = reader["Name"].ToString(),
                    ImageFileName = reader["ImageFileName"].ToString()
                };
                // Each definition receives the result of Clone on the call size answers, not the
                // parameters' own references.
                if (parameters.CallWidth != null) { slabDef.CallWidth = (Answer)parameters.CallWidth.Clone(); }
                if (parameters.CallHeight != null) { slabDef.CallHeight = (Answer)parameters.CallHeight.Clone(); }
                results.Add(slabDef);
            }
        }

        /// <summary>
        ///     Read records from the EntryDoorSlabDefinitionToGlass table and add results to applicable entries in the results
        ///     collection.
        /// </summary>
        private static void EntryDoorSlabDefinitionToGlassRead(IDataReader reader, EntryDoorSlabDefinitionList results, DataProviderType? localDataProviderType)
        {
            EntryDoorSlabDefinition slabDef = null;
            Int32 slabDefId;
            while (reader.Read())
            {
                // The last definition found is reused while consecutive rows carry the same id, so
                // a Find over results happens only when the id changes. Example: ids 5, 5, 7, 5
                // cause three Find calls.
                slabDefId = Convert.ToInt32(reader["SlabDefinitionID"]);
                if ((slabDef == null) || (slabDef.ID != slabDefId))
                {
                    slabDef = results.Find(item => item.ID == slabDefId);
                }
                // Rows whose id is not in results are skipped.
                if (slabDef != null)
                {
                    slabDef.GlassQuestionsAnswers.Add(new GenericQuestionToAnswer(
                        DBFactory.GetGUID(localDataProviderType, reader["GlassQuestionID"]),
                        DBFactory.GetGUID(localDataProviderType, reader["GlassAnswerID"])));
                }
            }
        }

        /// <summary>
        ///     Read records from the EntryDoorSlabDefinitionToAnswer table and add results to applicable entries in the results
        ///     collection.
        /// </summary>
        private static void EntryDoorSlabDefinitionToAnswerRead(IDataReader reader, EntryDoorSlabDefinitionList results, DataProviderType? localDataProviderType)
        {
            EntryDoorSlabDefinition slabDef = null;
            Int32 slabDefId;
            while (reader.Read())
            {
                // Uses the same lookup pattern as the glass reader, but the pairs go to
                // QuestionsAnswers, which GetEntryDoorSlabDefinition compares against the unit's
                // visible slab answers.
                slabDefId = Convert.ToInt32(reader["SlabDefinitionID"]);
                if ((slabDef == null) || (slabDef.ID != slabDefId))
                {
                    slabDef = results.Find(item => item.ID == slabDefId);
                }
                if (slabDef != null)
                {
                    slabDef.QuestionsAnswers.Add(new GenericQuestionToAnswer(
                        DBFactory.GetGUID(localDataProviderType, reader["QuestionID"]),
                        DBFactory.GetGUID(localDataProviderType, reader["AnswerID"])));
                }
            }
        }

        #endregion

        #region Entry Door Slab Glass Offsets

        internal static EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, EntryDoorSlabDefinition slabDefinition, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // A null unit or a schema before 3.7.3 gives null.
            if (unit == null) { return null; }
            if (schemaVersion < DBSchemaVersions.Version_3_7_3) { return null; }

            // The main glass answer is null when GetEntryDoorMainGlassQuestion returns null or its
            // question has no current answer. The overload below takes that null and keys it as
            // Guid.Empty.
            Answer glassSelection = GetEntryDoorMainGlassQuestion(connection, localDataProviderType, schemaVersion, unit, cache, cacheSettings)?.CurrentAnswer;
            return GetEntryDoorSlabGlassOffsetGroup(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, slabDefinition, glassSelection, cache, cacheSettings);
        }

        internal static EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int entryDoorGroupId, EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (schemaVersion < DBSchemaVersions.Version_3_7_3) { return null; }

            // The key parts are the group id, the slab definition id (or 0 when there is none) and
            // the main glass answer id (or Guid.Empty when there is none); string.Join calls
            // ToString on each part.
            EntryDoorSlabGlassOffsetGroup result = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate
                , string.Join(KeySeparator, new object[]
                            {
                                "GetEntryDoorSlabGlassOffsetGroup",
                                entryDoorGroupId,
                                slabDefinition != null ? slabDefinition.ID : 0,
                                mainGlassAnswer != null ? mainGlassAnswer.ID : Guid.Empty
                            }),
                () =>
                {
                    // The query runs only on a cache miss, and a null query result is replaced by
                    // an empty group so the cache has a value to store.
                    return GetEntryDoorSlabGlassOffsetGroup(connection, localDataProviderType, schemaVersion, entryDoorGroupId, slabDefinition, mainGlassAnswer) ?? new EntryDoorSlabGlassOffsetGroup();
                });

            // Results with an ID of zero or more are returned, and only a negative ID is reported
            // as null; the slab definition lookup, by contrast, also rejects zero.
            if (result.ID >= 0) { return result; }

            return null;
        }

        #endregion
    }
}
