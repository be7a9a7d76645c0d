/*
 * Reads attribute data for product groups and entry door slab templates from the database,
 * choosing table names, SQL clauses and parameter types from the schema version and the data
 * provider. Attribute lookups first get each group's table format (ANSI or Unicode), then query
 * the matching attributes table with parameters of that string type. The window set filtering
 * combines the product filter results with the centralized product filter rules. The slab
 * definition methods check their inputs, build a cache key and run the database reads through
 * RunCachedLookup; each definition row is read before its glass and answer rows, because those
 * rows are attached to definitions already in the result list.
 */
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Errors;
using TormeVex.IPerformanceLogging;
using TormeVex.ObjectExtensions;
using TormeVex.ProductGroups;
using ZALDETIA.LocalDataAccess;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Caching;
using System.Text;
using ZALDETIA.User;
using FENMERO.ParadigmSqlRetry;
using WeltaRia.Data.Cache;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Builds a map from group ID to table format. Schemas older than
        /// NVarcharAttributesVersion, and table types other than the two listed, return an empty
        /// map. A NULL AttributesFormat is read as Ansi. A repeated GroupID makes Dictionary.Add
        /// throw ArgumentException.
        /// </summary>
        internal static Dictionary<Int32, AttributesTableFormat> GetAttributeTableFormatsImplementation(IDbConnection connection, AttributesTableType attributesTableType, DBSchemaVersions schemaVersion)
        {
            var results = new Dictionary<Int32, AttributesTableFormat>();

            if (schemaVersion >= DBSchemaVersions.NVarcharAttributesVersion)
            {
                string query = String.Empty;
                if (attributesTableType == AttributesTableType.AttributesGroup)
                {
                    query = "SELECT GroupID, AttributesFormat FROM AttributesGroup";
                }
                else if (attributesTableType == AttributesTableType.AttrPricingGroup)
                {
                    query = "SELECT GroupID, AttributesFormat FROM AttrPricingGroup";
                }

                if (!String.IsNullOrWhiteSpace(query))
                {
                    using (IDbCommand cmd = connection.CreateCommand())
                    {
                        cmd.CommandText = query;
                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var groupId = Convert.ToInt32(reader["GroupID"]);
                                var tableFormat = AttributesTableFormat.Ansi;
                                if (reader["AttributesFormat"] != DBNull.Value)
                                {
                                    // The stored integer is cast straight to the enum.
                                    tableFormat = (AttributesTableFormat)Convert.ToInt32(reader["AttributesFormat"]);
                                }
                                results.Add(groupId, tableFormat);
                            }
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Looks up one group in the map from GetAttributeTableFormats, which is given the cache
        /// and its settings. A group that is not in the map gets Ansi, the same default used for a
        /// NULL format column.
        /// </summary>
        internal static AttributesTableFormat GetAttributeTableFormat(IDbConnection connection, AttributesTableType attributesTableType, Int32 groupId, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var attributeTableFormats = GetAttributeTableFormats(connection, attributesTableType, schemaVersion, cache, cacheSettings);
            if (!attributeTableFormats.TryGetValue(groupId, out AttributesTableFormat tableFormat))
            {
                tableFormat = AttributesTableFormat.Ansi;
            }
            return tableFormat;
        }

        #region Attributes
        /// <summary>
        /// Returns the first attrvalue matching the group and the three attribute keys, or an empty
        /// string when no row or only NULL is found. A null localDataProviderType turns on the
        /// NOLOCK hint and exact matching of all keys.
        /// </summary>
        internal static string LookupAttributesImplementation(IDbConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, string attr1, string attr2, string attr3, Int32 groupId, DateTime effectiveDate, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var usesWithNoLock = !localDataProviderType.HasValue;

            String result = String.Empty;

            using (IDbCommand command = connection.CreateCommand())
            {
                // Determine table format.
                var attributeTableFormat = GetAttributeTableFormat(connection, AttributesTableType.AttributesGroup, groupId, schemaVersion, cache, cacheSettings);

                //define query
                String query = "SELECT attrvalue FROM {0} {1} WHERE groupId = @groupId AND attr1 = @attr1 ";

                // Only with a local provider, an empty or null attr2 also matches rows holding a
                // single space. For example, attr2 = null sends "" as @attr2, and the clause
                // accepts attr2 = '' or attr2 = ' '.
                if (!usesWithNoLock && String.IsNullOrEmpty(attr2))
                {
                    query += "AND (attr2 = @attr2 OR attr2 = ' ') ";
                }
                else
                {
                    query += "AND attr2 = @attr2 ";
                }

                if (!usesWithNoLock && String.IsNullOrEmpty(attr3))
                {
                    query += "AND (attr3 = @attr3 OR attr3 = ' ') ";
                }
                else
                {
                    query += "AND attr3 = @attr3 ";
                }

                // Only ANSI tables on EffectiveDate schemas filter by date. Sorting descending
                // makes ExecuteScalar return the latest row dated on or before effectiveDate; on
                // SQL Server, rows with a NULL date sort after all dated rows.
                if (schemaVersion >= DBSchemaVersions.EffectiveDateVersion && attributeTableFormat == AttributesTableFormat.Ansi)
                {
                    query += " AND (EffectiveDate <= @effectiveDate or EffectiveDate is null) ";
                    query += " ORDER BY EffectiveDate DESC";
                }

                String withNoLock = usesWithNoLock ? "with (NOLOCK)" : String.Empty;
                string tableToUse;
                if (attributeTableFormat == AttributesTableFormat.Unicode)
                {
                    tableToUse = "AttributesN";
                }
                else
                {
                    tableToUse = "Attributes";
                }
                // {0} becomes the table name and {1} the optional NOLOCK hint. Both come only from
                // fixed literals in this method.
                query = String.Format(query, tableToUse, withNoLock);

                //set properties
                command.CommandText = query;
                command.CommandType = CommandType.Text;

                //add params
                DBFactory.AddParameterInt32(command, "@groupId", groupId);

                // The parameter string type follows the table format: Unicode for AttributesN,
                // ANSI for Attributes. Null keys are sent as empty strings.
                if (attributeTableFormat == AttributesTableFormat.Unicode)
                {
                    DBFactory.AddParameterUnicodeString(command, "@attr1", attr1 ?? String.Empty, 254, false);
                    DBFactory.AddParameterUnicodeString(command, "@attr2", attr2 ?? String.Empty, 254, false);
                    DBFactory.AddParameterUnicodeString(command, "@attr3", attr3 ?? String.Empty, 254, false);
                }
                else
                {
                    DBFactory.AddParameterAnsiString(command, "@attr1", attr1 ?? String.Empty, 254, false);
                    DBFactory.AddParameterAnsiString(command, "@attr2", attr2 ?? String.Empty, 254, false);
                    DBFactory.AddParameterAnsiString(command, "@attr3", attr3 ?? String.Empty, 254, false);
                    // @effectiveDate is added under the same condition that adds the date clause
                    // to the query, so the Unicode query never references it.
                    if (schemaVersion >= DBSchemaVersions.EffectiveDateVersion)
                    {
                        DBFactory.AddParameterDate(command, "@effectiveDate", effectiveDate);
                    }
                }

                object value = command.ExecuteScalar();
                if (value != null && value != DBNull.Value)
                {
                    result = value.ToString();
                }
            }

            return result;
        }
        #endregion // Attributes

        #region Filtering

        /// <summary>
        /// Gets a set of indexes of records in <c>WindowSetList</c> that the user-specified
        /// Product Filters don't allow access to, adjusted by the CPFR rules when they are configured.
        /// </summary>
        /// <param name="localDataProviderType">DataProvider type based on connection string</param>
        /// <returns>a collection of indexes for records in <c>WindowSetList</c></returns>
        /// <param name="connection">connectin object.</param>
        /// <param name="client">ClientInfo object</param>
        /// <param name="user">clsUser object</param>
        /// <param name="currentContext">WebConfiguratorContext object</param>
        /// <param name="schemaVersion">DBSchemaVersions object</param>
        internal static HashSet<Int32> GetFilteredWindowsets(OnDemandConnection connection,
            DataProviderType? localDataProviderType, ClientInfo client, clsUser user,
            WebConfiguratorContext currentContext, DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, CentralizedProductFilterRuleSet cpfRuleSet)
        {
            var hiddenWindowSets = new HashSet<Int32>();

            if (schemaVersion >= DBSchemaVersions.ProductGroups_1)
            {
                hiddenWindowSets = GetRecordsHiddenByProductFilters(client, user,
                    currentContext, connection, schemaVersion, localDataProviderType, cache, cacheSettings, "ProductFiltersToWindowSets", "WindowSetID");

                // Each rule result changes a set ID only in one of two cases. For example, if set
                // 7 is hidden by product filters and has Exclude, 7 is removed from the hidden
                // set. If set 9 is not hidden and has Include, 9 is added. Any other combination
                // leaves the set as it is.
                var filteredItems = FilterOutSeriesWindowSeriesByCPFR(connection, localDataProviderType, cpfRuleSet);

                foreach (var item in filteredItems)
                {
                    if (hiddenWindowSets.Contains(item.Key) && item.Value == FilteringTypes.Exclude)
                    {
                        hiddenWindowSets.Remove(item.Key);
                    }
                    else if (!hiddenWindowSets.Contains(item.Key) && item.Value == FilteringTypes.Include)
                    {
                        hiddenWindowSets.Add(item.Key);
                    }
                }
            }

            return hiddenWindowSets;
        }
        #endregion

        #region Entry Door

        #region Templates
        #region Slab Definition
        /// <summary>
        /// Finds the slab definition that matches the unit's current slab answers. Returns null for
        /// a null unit, an old schema, missing call sizes, any hidden slab question, or no match.
        /// Throws when supplied parameters name a different group than the unit.
        /// </summary>
        internal static EntryDoorSlabDefinition GetEntryDoorSlabDefinition(OnDemandConnection connection,
            DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, EntryDoorSlabDefinitionLookupParameters parameters,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (unit == null)
            {
                return null;
            }

            if (schemaVersion < DBSchemaVersions.EntryDoorWizardVersion)
            {
                return null;
            }

            if (parameters != null && parameters.GroupId != unit.EntryDoorGroupID)
            {
                throw new ArgumentException($"The {nameof(EntryDoorSlabDefinitionLookupParameters)}.{nameof(EntryDoorSlabDefinitionLookupParameters.GroupId)} property must match the {nameof(AWindow)}.{nameof(AWindow.EntryDoorGroupID)} property.");
            }

            // With no parameters given, they are built from the unit. Call-size groups need
            // visible, answered width and height dimensions; otherwise the method gives up and
            // returns null.
            if (parameters == null)
            {
                parameters = new EntryDoorSlabDefinitionLookupParameters
                {
                    GroupId = unit.EntryDoorGroupID,
                    GroupSizeType = GetEntryDoorGroupSizeType(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, cache, cacheSettings),
                };
                if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
                {
                    var widthDimension = unit.Dimensions.FindByType(MeasurementTypes.Width);
                    var heightDimension = unit.Dimensions.FindByType(MeasurementTypes.Height);
                    if (widthDimension == null || !widthDimension.Visible || widthDimension.CurrentAnswer == null || heightDimension == null || !heightDimension.Visible || heightDimension.CurrentAnswer == null)
                    {
                        return null;
                    }
                    parameters.CallWidth = unit.GetCallSizeAnswer(MeasurementTypes.Width, widthDimension.CurrentAnswerBackendName);
                    parameters.CallHeight = unit.GetCallSizeAnswer(MeasurementTypes.Height, heightDimension.CurrentAnswerBackendName);
                }
            }

            // This check repeats for parameters the caller supplied, which may lack a call width
            // or height.
            if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
            {
                if (parameters.CallWidth == null || parameters.CallHeight == null)
                {
                    return null;
                }
            }

            var slabQuestions = GetEntryDoorQuestions(connection, localDataProviderType, schemaVersion, unit, EntryDoorQuestionCategories.Slab, cache, cacheSettings);

            // A visible question with no answer is paired with Guid.Empty, so unanswered questions
            // still take part in matching.
            var slabQA = slabQuestions.Cast<Question>().Where(q => q.Visible).Select(q =>
                new GenericQuestionToAnswer(q.QuestionID, q.CurrentAnswer != null ? q.CurrentAnswer.ID : Guid.Empty)
            ).ToList();

            // The two counts differ only when a slab question is hidden, and then no lookup is
            // done.
            if (slabQuestions.Count != slabQA.Count)
            {
                return null;
            }

            EntryDoorSlabDefinition slabDefinition;
            // The key joins the method name, the parameter key and the hash code of each
            // question/answer pair, so a different answer set gives a different cache entry.
            var cacheKey = String.Join(KeySeparator, new [] { nameof(GetEntryDoorSlabDefinition), parameters.GetKey(), String.Join(KeySeparator, slabQA.Select(qa => qa.GetHashCode().ToString())) });
            slabDefinition = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate, cacheKey,
                () =>
                {
                    EntryDoorSlabDefinition result = null;
                    EntryDoorSlabDefinitionList slabDefinitions = GetEntryDoorSlabDefinitions(connection, localDataProviderType, schemaVersion, parameters, cache, cacheSettings);
                    if (slabDefinitions != null)
                    {
                        // A definition matches when it has as many pairs as the unit and every
                        // pair it holds is found, by equality, among the unit's pairs.
                        result = slabDefinitions.Where(sd => sd.QuestionsAnswers.Count == slabQA.Count && sd.QuestionsAnswers.All(qa => slabQA.Contains(qa))).FirstOrDefault();
                    }
                    // When nothing matches, an empty definition is returned instead of null; the
                    // ID check below returns null when its ID is not positive.
                    return result ?? new EntryDoorSlabDefinition();
                }
            );

            if (slabDefinition.ID <= 0)
            {
                return null;
            }

            return slabDefinition;
        }

        /// <summary>
        /// Checks the inputs the same way as the single lookup, then caches the full list under the
        /// method name and parameters.GetKey(). The lambda calls the private four-argument
        /// overload, which does the database reads.
        /// </summary>
        internal static EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, EntryDoorSlabDefinitionLookupParameters parameters, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (parameters == null)
            {
                return null;
            }

            if (schemaVersion < DBSchemaVersions.EntryDoorWizardVersion)
            {
                return null;
            }

            if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
            {
                if (parameters.CallWidth == null || parameters.CallHeight == null)
                {
                    return null;
                }
            }

            var cacheKey = String.Join(KeySeparator, new [] { nameof(GetEntryDoorSlabDefinitions), parameters.GetKey() });
            EntryDoorSlabDefinitionList result = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate, cacheKey,
                () =>
                {
                    return GetEntryDoorSlabDefinitions(connection, localDataProviderType, schemaVersion, parameters);
                });
            return result;
        }

        /// <summary>
        /// Loads definitions and their glass and answer pairs with three queries that share one
        /// WHERE clause and one set of parameters.
        /// </summary>
        private static EntryDoorSlabDefinitionList GetEntryDoorSlabDefinitions(OnDemandConnection connection, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, EntryDoorSlabDefinitionLookupParameters parameters)
        {
            EntryDoorSlabDefinitionList results = new EntryDoorSlabDefinitionList();

            StringBuilder slabDefinitionSb = new StringBuilder();
            slabDefinitionSb.Append("SELECT ID, Name, ImageFileName FROM EntryDoorSlabDefinitions SD").AppendWithNoLock(localDataProviderType).AppendLine();
            StringBuilder whereSb = new StringBuilder("WHERE ");
            // Before EntryDoorWizardV2LameQuerying, definitions are filtered only by call width
            // and height. Newer schemas filter by group, and add the call size filter only for
            // call-size groups.
            if (schemaVersion < DBSchemaVersions.EntryDoorWizardV2LameQuerying)
            {
                whereSb.AppendLine("SD.CallWidth = @CallWidthId AND SD.CallHeight = @CallHeightId");
            }
            else
            {
                whereSb.Append("SD.GroupID = @GroupID");
                if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
                {
                    whereSb.Append(" AND SD.CallWidth = @CallWidthId AND SD.CallHeight = @CallHeightId");
                }
            }
            slabDefinitionSb.AppendLine(whereSb.ToString());

            // The glass and answer queries join EntryDoorSlabDefinitions and reuse the same WHERE
            // text, so their child rows belong to the same definitions as the first query.
            StringBuilder glassSb = new StringBuilder("SELECT STG.SlabDefinitionID, STG.GlassQuestionID, STG.GlassAnswerID FROM EntryDoorSlabDefinitionToGlass STG").AppendWithNoLock(localDataProviderType);
            StringBuilder answerSb = new StringBuilder("SELECT STA.SlabDefinitionID, STA.QuestionID, STA.AnswerID FROM EntryDoorSlabDefinitionToAnswer STA").AppendWithNoLock(localDataProviderType);
            glassSb.AppendLine().Append("INNER JOIN EntryDoorSlabDefinitions SD").AppendWithNoLock(localDataProviderType).AppendLine(" ON SD.ID = STG.SlabDefinitionID");
            glassSb.AppendLine(whereSb.ToString());
            answerSb.AppendLine().Append("INNER JOIN EntryDoorSlabDefinitions SD").AppendWithNoLock(localDataProviderType).AppendLine(" ON SD.ID = STA.SlabDefinitionID");
            answerSb.AppendLine(whereSb.ToString());

            using (IDbCommand command = connection.Connection.CreateCommand())
            {
                if (parameters.GroupSizeType == EntryDoorGroupSizeType.CallSize)
                {
                    DBFactory.AddParameterGuid(command, "@CallWidthId", parameters.CallWidth.ID, localDataProviderType);
                    DBFactory.AddParameterGuid(command, "@CallHeightId", parameters.CallHeight.ID, localDataProviderType);
                }
                DBFactory.AddParameterInt32(command, "@GroupID", parameters.GroupId);

                // SQL Server Compact does not run several statements in one command, so the three
                // texts are run one after another on the same command. The loop index fixes the
                // order: definitions first, then glass, then answers.
                if (localDataProviderType == DataProviderType.SqlCe)
                {
                    for (int i = 0; i < 3; i++)
                    {
                        switch (i)
                        {
                            case 0: // Slab Definitions
                                command.CommandText = slabDefinitionSb.ToString();
                                using (var reader = command.ExecuteReader())
                                {
                                    EntryDoorSlabDefinitionRead(reader, results, parameters);
                                }
                                break;
                            case 1: // Glass
                                command.CommandText = glassSb.ToString();
                                using (var reader = command.ExecuteReader())
                                {
                                    EntryDoorSlabDefinitionToGlassRead(reader, results, localDataProviderType);
                                }
                                break;
                            case 2: // Answers
                                command.CommandText = answerSb.ToString();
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
                    // Other providers get one batch whose result sets are read in the same order
                    // with NextResult. A missing later result set just leaves those collections
                    // empty.
                    command.CommandText = String.Join(";\n", slabDefinitionSb.ToString(), glassSb.ToString(), answerSb.ToString());
                    using (var reader = command.ExecuteReader())
                    {
                        EntryDoorSlabDefinitionRead(reader, results, parameters);
                        if (reader.NextResult())
                        {
                            EntryDoorSlabDefinitionToGlassRead(reader, results, localDataProviderType);
                        }
                        if (reader.NextResult())
                        {
                            EntryDoorSlabDefinitionToAnswerRead(reader, results, localDataProviderType);
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Adds one definition per row. The lookup's call width and height answers are cloned onto
        /// each definition when present. A NULL Name or ImageFileName becomes an empty string
        /// through DBNull.ToString.
        /// </summary>
        private static void EntryDoorSlabDefinitionRead(IDataReader reader, EntryDoorSlabDefinitionList results, EntryDoorSlabDefinitionLookupParameters parameters)
        {
            EntryDoorSlabDefinition slabDef = null;
            while (reader.Read())
            {
                slabDef = new EntryDoorSlabDefinition()
                {
                    ID = Convert.ToInt32(reader["ID"]),
                    Name = reader["Name"].ToString(),
                    ImageFileName = reader["ImageFileName"].ToString()
                };
                if (parameters.CallWidth != null)
                {
                    slabDef.CallWidth = (Answer)parameters.CallWidth.Clone();
                }
                if (parameters.CallHeight != null)
                {
                    slabDef.CallHeight = (Answer)parameters.CallHeight.Clone();
                }
                results.Add(slabDef);
            }
        }

        /// <summary>
        /// The last matched definition is remembered, so consecutive rows for the same ID skip the
        /// linear Find. Rows whose definition is not in the list are dropped.
        /// </summary>
        private static void EntryDoorSlabDefinitionToGlassRead(IDataReader reader, EntryDoorSlabDefinitionList results, DataProviderType? localDataProviderType)
        {
            int slabDefId = 0;
            EntryDoorSlabDefinition slabDef = null;
            while (reader.Read())
            {
                slabDefId = Convert.ToInt32(reader["SlabDefinitionID"]);
                if (slabDef == null || slabDef.ID != slabDefId)
                {
                    slabDef = results.Find(item => item.ID == slabDefId);
                }
                if (slabDef != null)
                {
                    slabDef.GlassQuestionsAnswers.Add(new GenericQuestionToAnswer(DBFactory.GetGUID(localDataProviderType, reader["GlassQuestionID"]), DBFactory.GetGUID(localDataProviderType, reader["GlassAnswerID"])));
                }
            }
        }

        /// <summary>
        /// Fills QuestionsAnswers, the pairs that GetEntryDoorSlabDefinition compares with the
        /// unit's answers, with the same lookup and dropping rules as the glass reader.
        /// </summary>
        private static void EntryDoorSlabDefinitionToAnswerRead(IDataReader reader, EntryDoorSlabDefinitionList results, DataProviderType? localDataProviderType)
        {
            int slabDefId = 0;
            EntryDoorSlabDefinition slabDef = null;
            while (reader.Read())
            {
                slabDefId = Convert.ToInt32(reader["SlabDefinitionID"]);
                if (slabDef == null || slabDef.ID != slabDefId)
                {
                    slabDef = results.Find(item => item.ID == slabDefId);
                }
                if (slabDef != null)
                {
                    slabDef.QuestionsAnswers.Add(new GenericQuestionToAnswer(DBFactory.GetGUID(localDataProviderType, reader["QuestionID"]), DBFactory.GetGUID(localDataProviderType, reader["AnswerID"])));
                }
            }
        }
        #endregion
        #region Slab Glass Offset Group
        /// <summary>
        /// Returns null for a null unit or an old schema. The main glass answer is null when that
        /// question or its answer is missing, and the lookup continues with it.
        /// </summary>
        internal static EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(OnDemandConnection connection,
            DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, AWindow unit, EntryDoorSlabDefinition slabDefinition,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (unit == null)
            {
                return null;
            }

            if (schemaVersion < DBSchemaVersions.EntryDoorWizardVersion)
            {
                return null;
            }

            Answer mainGlassAnswer = GetEntryDoorMainGlassQuestion(connection, localDataProviderType, schemaVersion, unit, cache, cacheSettings)?.CurrentAnswer;
            return GetEntryDoorSlabGlassOffsetGroup(connection, localDataProviderType, schemaVersion, unit.EntryDoorGroupID, slabDefinition, mainGlassAnswer, cache, cacheSettings);
        }

        /// <summary>
        /// The cache key uses 0 for a null slab definition and Guid.Empty for a null glass answer.
        /// A null result from the uncached lookup is replaced by an empty group.
        /// </summary>
        internal static EntryDoorSlabGlassOffsetGroup GetEntryDoorSlabGlassOffsetGroup(OnDemandConnection connection,
            DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, int entryDoorGroupId, EntryDoorSlabDefinition slabDefinition, Answer mainGlassAnswer,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (schemaVersion < DBSchemaVersions.EntryDoorWizardVersion)
            {
                return null;
            }

            var cacheKey = String.Join(KeySeparator, new object[]{ nameof(GetEntryDoorSlabGlassOffsetGroup), entryDoorGroupId, slabDefinition != null ? slabDefinition.ID : 0, mainGlassAnswer != null ? mainGlassAnswer.ID : Guid.Empty});
            var result = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.EntryDoorTemplate, cacheKey,
                () =>
                {
                    return GetEntryDoorSlabGlassOffsetGroup(connection, localDataProviderType, schemaVersion, entryDoorGroupId, slabDefinition, mainGlassAnswer) ?? new EntryDoorSlabGlassOffsetGroup();
                });

            // Only a negative ID gives null; a group with ID 0 is returned as it is.
            if (result.ID < 0)
            {
                return null;
            }
            return result;
        }
        #endregion
        #endregion
        #endregion
    }
}
