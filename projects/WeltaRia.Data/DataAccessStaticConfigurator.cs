/*
 * Reads door-configuration catalog data through plain IDbConnection commands: a door model with
 * its presets and size ranges, series images and series families, attribute rows used for
 * question/answer filtering, and product lists with their tiles and questions. Each method checks
 * DBSchemaVersions first and returns null, zero or an empty result on schemas too old to hold the
 * data. Several lookups go through RunCachedLookup with keys built from the locale and the
 * requested IDs, so translated results are cached per language. The attribute readers call
 * GetAttributeTableFormat to choose between the Attributes and AttributesN tables, and only the
 * Attributes path filters by effective date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using ZALDETIA.LocalDataAccess;
using TormeVex;
using ZALDETIA.User;
using System.Runtime.Caching;
using System.Collections.Concurrent;
using FENMERO.ParadigmSqlRetry;
using System.Runtime.CompilerServices;
using WeltaRia.Conversion;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Loads the door model whose BackendName matches, translating its display name, and
        /// optionally attaches its preset list with size ranges in two further queries on the same
        /// connection; returns null when the schema is too old or no model row matches.
        /// </summary>
        internal static WeltaRia.DoorModels.DoorModel
            GetDoorModel(IDbConnection connection, DataProviderType? providerType
            , DBSchemaVersions schemaVersion, string backendName, bool loadPresets
            , bool enableTranslator, Translator translator)
        {
            // Callers must handle a null result here as well as when no model is found.
            if (schemaVersion < DBSchemaVersions.Paradigm36_Revamped)
                return null;

            // Stays null unless the reader returns a row, which is what the final return passes
            // back on a miss.
            var m = default(WeltaRia.DoorModels.DoorModel);
            var presetListId = 0;

            using (var cmd = connection.CreateCommand())
            {
                // Newer schemas are sent the name as a Unicode parameter and older ones as ANSI,
                // both with a 50-character size.
                if (schemaVersion >= DBSchemaVersions.Paradigm36_UnicodeNames)
                    DBFactory.AddParameterUnicodeString(cmd, "@BackendName", backendName, 50, true);
                else
                    DBFactory.AddParameterAnsiString(cmd, "@BackendName", backendName, 50, true);
                
                cmd.CommandText =  "select ID, DisplayName, PresetListID from DoorModels where BackendName = @BackendName";
                using (var rdr = cmd.ExecuteReader())
                {
                    // Only the first matching row is used; any further rows with the same
                    // BackendName are ignored.
                    if (rdr.Read())
                    {
                        m = new WeltaRia.DoorModels.DoorModel()
                        {
                            ID = rdr.GetInt32(0)
                            , DisplayName = rdr.GetString(1)
                            , BackendName = backendName
                        };

                        // The translation lookup is keyed by the model ID as a string plus the
                        // "DisplayName" field.
                        m.DisplayName = Translate(m.DisplayName, TranslationTables.Model, m.ID.ToString(), "DisplayName", enableTranslator, translator);

                        // A NULL PresetListID leaves presetListId at 0, which later skips preset
                        // loading entirely.
                        if (!rdr.IsDBNull(2))
                            presetListId = rdr.GetInt32(2);
                    }
                }
            }

            // presetListId can only be above 0 when a row was read, so m is never null inside this
            // block.
            if (loadPresets && presetListId > 0)
            {
                // Presets stays unset when loadPresets is false or the model has no preset list.
                m.Presets = new DoorModels.DoorModelPresetList();

                // build initial list of presets, store in dictionary by ID so that range classes can reference it later
                var cachedPresets = new Dictionary<int, DoorModels.DoorModelPreset>();

                using (var cmd = connection.CreateCommand())
                {
                    DBFactory.AddParameterInt32(cmd, "@PresetListID", presetListId);

                    // The inner joins drop presets whose question or answer row is missing, while
                    // the left join keeps presets that have no sub-unit path.
                    cmd.CommandText = @"
select p.ID, p.SortOrder, p.IsCommonQuestion, su.DelimitedPath
, q.QuestionLevel, q.QuestionGroupBackendName, q.QuestionBackendName, a.AnswerValue
from ((Presets p
inner join PresetQuestions q on p.PresetQuestionID = q.ID)
inner join PresetAnswers a on p.PresetAnswerID = a.ID)
left join PresetSubUnitPaths su on p.SubUnitPathID = su.ID
where p.PresetListID = @PresetListID
";
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // SubUnitPath is the pipe-delimited path split into segments, so
                            // "Frame|Sill" becomes two elements; Convert.ToInt32 lets the level
                            // column be any numeric type before it is cast to the enum.
                            var preset = new DoorModels.DoorModelPreset()
                            {
                                ID = rdr.GetInt32(0)
                                , SortOrder = rdr.GetInt32(1)
                                , IsCommonQuestion = rdr.GetBoolean(2)
                                , SubUnitPath = rdr.IsDBNull(3) ? null : rdr.GetString(3).Split('|')
                                , Level = (DoorModels.PresetQuestionLevels)Convert.ToInt32(rdr[4])
                                , QuestionGroupBackendName = rdr.IsDBNull(5) ? null : rdr.GetString(5)
                                , QuestionBackendName = rdr.GetString(6)
                                , AnswerValue = rdr.GetString(7)
                            };

                            // The dictionary lets the range query below find a preset by ID;
                            // Dictionary.Add throws if the same preset ID is read twice.
                            cachedPresets.Add(preset.ID, preset);
                            m.Presets.Add(preset);
                        }
                    }
                }

                // now load up the ranges and add to appropriate preset
                using (var cmd = connection.CreateCommand())
                {
                    // Ranges are selected by door model ID rather than preset list, so rows can
                    // name presets that are not in this list.
                    DBFactory.AddParameterInt32(cmd, "@DoorModelID", m.ID);

                    cmd.CommandText = @"
select r.PresetID, r.RangeDimension
, r.LowerBound, r.UpperBound, r.IncludeLowerBound, r.IncludeUpperBound
, r.AnswerCalculation, a.AnswerValue, r.OffsetValue
from DoorModelPresetRanges r
left join PresetAnswers a on r.PresetAnswerID = a.ID
where r.DoorModelID = @DoorModelID
";
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            var thePresetID = rdr.GetInt32(0);

                            // A NULL bound becomes Single.MinValue or Single.MaxValue so the range
                            // is open on that side, and a NULL offset becomes 0; a NULL fixed
                            // answer stays null.
                            var range = new DoorModels.DoorModelPresetRange()
                            {
                                Dimension = (DoorModels.DoorModelDimensions)Convert.ToInt32(rdr[1])
                                , LowerBound = rdr.IsDBNull(2) ? Single.MinValue : rdr.GetFloat(2)
                                , UpperBound = rdr.IsDBNull(3) ? Single.MaxValue : rdr.GetFloat(3)
                                , IncludeLowerBound = rdr.GetBoolean(4)
                                , IncludeUpperBound = rdr.GetBoolean(5)
                                , AnswerCalculation = (DoorModels.DoorModelAnswerCalculations)Convert.ToInt32(rdr[6])
                                , AnswerFixedValue = rdr.IsDBNull(7) ? null : rdr.GetString(7)
                                , AnswerOffset = rdr.IsDBNull(8) ? 0 : rdr.GetFloat(8)
                            };

                            DoorModels.DoorModelPreset cachedPreset;
                            // Ranges whose PresetID was not loaded above are dropped silently.
                            if (cachedPresets.TryGetValue(thePresetID, out cachedPreset))
                            {
                                // SizeRanges is created only when a first range arrives, so
                                // presets without ranges keep a null list.
                                if (cachedPreset.SizeRanges == null)
                                    cachedPreset.SizeRanges = new DoorModels.DoorModelPresetRangeList();
                                cachedPreset.SizeRanges.Add(range);
                            }
                        }
                    }
                }

                // Sorting happens after ranges are attached and orders presets by SortOrder
                // ascending; the query itself has no ORDER BY.
                m.Presets.Sort(delegate (DoorModels.DoorModelPreset x, DoorModels.DoorModelPreset y) 
                {
                    return x.SortOrder.CompareTo(y.SortOrder);
                });
            }

            return m;
        }

        /// <summary>
        /// Returns the image location of the series template for a window set and passes the series
        /// ID out; on schemas before Paradigm34 or with no match it returns an empty string and 0.
        /// </summary>
        internal static string GetSeriesImage(IDbConnection Connection, int WSID, out int iSeriesID, DBSchemaVersions SchemaVersion)
        {
            var ImageLoc = string.Empty;
            iSeriesID = 0;

            // The subquery maps the window set to its series ID, and the Type filter limits the
            // match to series templates.
            if (SchemaVersion >= DBSchemaVersions.Paradigm34)
            {
                // Limit ImageLocation to series.
                var sSql = @"SELECT ID, ImageLocation 
                            FROM   Templates 
                            WHERE Type = @Type AND ID = (SELECT seriesID FROM WindowSets WHERE WindowSetID = @WSID)";

                using (var cmdSeries = Connection.CreateCommand())
                {
                    cmdSeries.CommandText = sSql;

                    var paramType = cmdSeries.CreateParameter();
                    paramType.DbType = DbType.Int32;
                    paramType.ParameterName = "Type";
                    paramType.Value = (int)DoorSeriesReader.TemplateType.Series; // Type = 1 for series
                    cmdSeries.Parameters.Add(paramType);

                    IDbDataParameter prm1 = cmdSeries.CreateParameter();
                    prm1.DbType = DbType.Int32;
                    prm1.ParameterName = "WSID";
                    prm1.Value = WSID;
                    cmdSeries.Parameters.Add(prm1);

                    // If several rows come back, the loop leaves the ID and image of the last one.
                    using (var SeriesReader = cmdSeries.ExecuteReader())
                    {
                        while (SeriesReader.Read())
                        {
                            iSeriesID = Convert.ToInt32(SeriesReader["ID"]);
                            // A NULL image still sets iSeriesID, so a caller can get a valid
                            // series ID with an empty image path.
                            if (SeriesReader["ImageLocation"] != DBNull.Value)
                                ImageLoc = SeriesReader["ImageLocation"].ToString();
                        }
                    }
                }
            }

            return ImageLoc;
        }

        /// <summary>
        /// Builds an ID-to-Template map of all series family templates with translated display
        /// names, or an empty map on schemas before Paradigm32_Series.
        /// </summary>
        internal static Dictionary<int, Template> GetSeriesFamilyCache(IDbConnection connection, DBSchemaVersions schemaVersion, bool enableTranslator, Translator translator)
        {
            var output = new Dictionary<int, Template>();

            if (schemaVersion < DBSchemaVersions.Paradigm32_Series)
                return output;

            using (var cmd = connection.CreateCommand())
            {
                var sql = "SELECT ID, DisplayName, ImageLocation, BackendName FROM Templates WHERE Type = @Type ORDER BY DisplayName";
                cmd.CommandText = sql;

                var paramType = cmd.CreateParameter();
                paramType.DbType = DbType.Int32;
                paramType.ParameterName = "Type";
                paramType.Value = (int)DoorSeriesReader.TemplateType.SeriesFamily; // Type = 7 for series family
                cmd.Parameters.Add(paramType);

                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var seriesFamily = new Template();
                        seriesFamily.ID = Convert.ToInt32(reader["ID"]);

                        if (!Convert.IsDBNull(reader["ImageLocation"]))
                            seriesFamily.ImagePath = reader["ImageLocation"].ToString();

                        // The translation key joins the series family type number and the template
                        // ID with an underscore, so ID 12 gives that type's integer, "_" and "12".
                        seriesFamily.DisplayName = Translate(reader["DisplayName"].ToString(), TranslationTables.Series, string.Format("{0}_{1}", (int)DoorSeriesReader.TemplateType.SeriesFamily, seriesFamily.ID), "DisplayName", enableTranslator, translator);

                        // BackendName is read without a NULL check; DBNull.ToString yields an
                        // empty string.
                        seriesFamily.BackendName = reader["BackendName"].ToString();

                        // When an ID repeats, the first row read is kept and later ones are
                        // skipped instead of throwing.
                        if (!output.ContainsKey(seriesFamily.ID))
                            output.Add(seriesFamily.ID, seriesFamily);
                    }
                }
            }

            return output;
        }

        /// <summary>
        /// Returns the series family ID for a window set's series, or 0 when the schema is older,
        /// no mapping row exists, or the value is NULL.
        /// </summary>
        internal static int GetSeriesFamilyIDForWindowSet(IDbConnection connection, DBSchemaVersions schemaVersion, int windowsetID)
        {
            var output = 0;

            if (schemaVersion >= DBSchemaVersions.Paradigm32_Series)
            {
                using (var cmd = connection.CreateCommand())
                {
                    var sql = "SELECT SeriesFamilyID FROM SeriesToSeriesFamily INNER JOIN Windowsets ON Windowsets.SeriesID = SeriesToSeriesFamily.SeriesID WHERE WindowsetID = @WindowsetID";
                    cmd.CommandText = sql;

                    var paramWSID = cmd.CreateParameter();
                    paramWSID.DbType = DbType.Int32;
                    paramWSID.ParameterName = "@WindowsetID";
                    paramWSID.Value = windowsetID;
                    cmd.Parameters.Add(paramWSID);

                    using (var reader = cmd.ExecuteReader())
                    {
                        // Only the first row counts if a series maps to several families.
                        if (reader.Read())
                        {
                            if (!Convert.IsDBNull(reader["SeriesFamilyID"]))
                                output = Convert.ToInt32(reader["SeriesFamilyID"]);
                        }
                    }
                }
            }

            return output;
        }

        /// <summary>
        /// Flattens each attribute row of a group into one string array by splitting the three Attr
        /// columns on "||" and interleaving their segments, then appending AttrValue and dropping
        /// blank and "-" entries.
        /// </summary>
        internal static string[][] LookupQAFilteringTable(IDbConnection pplusConn, int groupID, DBSchemaVersions schemaVersion, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var output = new List<String[]>();
            string[] Attr1 ;
            string[] Attr2;
            string[] Attr3;
            // String.Split takes the multi-character separator as a string array;
            // StringSplitOptions.None keeps empty segments so positions line up across the three
            // columns until the final filter.
            var SplittingCharacter = new string[] { "||" };
            // The table format decides whether the query reads Attributes or AttributesN.
            var attrTableFormat = GetAttributeTableFormat(pplusConn, AttributesTableType.Default, groupID, schemaVersion, cache, cacheSettings);
            // Only the table name is formatted into the text; the group ID is passed as a
            // parameter.
            var commandText = "SELECT Attr1, Attr2, Attr3, AttrValue FROM {0} WHERE GroupID = @GroupID";

            using (var selectCommand = pplusConn.CreateCommand())
            {
                if (attrTableFormat == AttributesTableFormat.NVarCharLimits)
                {
                    commandText = string.Format(commandText, "AttributesN");
                }
                else
                {
                    commandText = string.Format(commandText, "Attributes");
                }

                selectCommand.CommandText = commandText;
                
                DBFactory.AddParameterInt32(selectCommand, "@GroupID", groupID);

                using (var recordReader = selectCommand.ExecuteReader())
                {
                    while (recordReader.Read())
                    {
                        var rowAttr = new List<string>();
                        // The || string in the AttrValue needs to be split again
                        Attr1 = recordReader["Attr1"].ToString().Split(SplittingCharacter, StringSplitOptions.None);
                        // A NULL column turns into an empty string via DBNull.ToString, which
                        // splits to a single empty segment that the final filter removes.
                        Attr2 = recordReader["Attr2"].ToString().Split(SplittingCharacter, StringSplitOptions.None);
                        Attr3 = recordReader["Attr3"].ToString().Split(SplittingCharacter, StringSplitOptions.None);

                        // Combine all the internal attribute columns
                        for (var j = 0; j < Attr1.Length; j++)
                        {
                            rowAttr.Add(Attr1[j]);

                            if(j < Attr2.Length)
                            {
                                rowAttr.Add(Attr2[j]);
                            }

                            if(j < Attr3.Length)
                            {
                                rowAttr.Add(Attr3[j]);
                            }
                        }

                        // Add the value in
                        rowAttr.Add(recordReader["AttrValue"].ToString());

                        // Don't want to include any arrays that only contain empty strings or "-"
                        output.Add(rowAttr.Where(val => val !=string.Empty && val != "-").ToArray());
                    }
                }
            }

            // Rows can differ in length after filtering, which LookupQAFilteringTableLegacy has to
            // allow for.
            return output.ToArray();
        }
            
        /// <summary>
        /// Returns every attribute row of a group as FullAttributeRecord objects with the three
        /// Attr columns unsplit; on the Attributes table only rows effective on or before
        /// effectiveDate or with no date are included.
        /// </summary>
        internal static System.Collections.Generic.List<FullAttributeRecord> GetAttributeRecords(IDbConnection pplusConn, int groupID, DateTime effectiveDate, DBSchemaVersions schemaVersion, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var output = new System.Collections.Generic.List<FullAttributeRecord>();
            var attributeTableFormat = GetAttributeTableFormat(pplusConn, AttributesTableType.Default, groupID, schemaVersion, cache, cacheSettings);
            // The trailing space lets the effective-date clause be appended directly without
            // breaking the SQL.
            var commandText = "SELECT Attr1, Attr2, Attr3, AttrValue FROM {0} WHERE GroupID = @groupId ";

            using (var pplusCommand = pplusConn.CreateCommand())
            {
                DBFactory.AddParameterInt32(pplusCommand, "@groupId", groupID);

                // AttributesN rows are returned with no date filter and no date parameter.
                if (attributeTableFormat == AttributesTableFormat.NVarCharLimits)
                {
                    commandText = string.Format(commandText, "AttributesN");
                }
                else
                {
                    commandText = string.Format(commandText, "Attributes");
                    commandText += "AND (EffectiveDate <= @effectiveDate OR EffectiveDate IS NULL)";

                    // The date parameter is added only when the clause that uses it is in the SQL.
                    DBFactory.AddParameterDate(pplusCommand, "@effectiveDate", effectiveDate);
                }

                pplusCommand.CommandText = commandText;
                using (var attributeReader = pplusCommand.ExecuteReader())
                {
                    while (attributeReader.Read())
                    {
                        var newRecord = new FullAttributeRecord(groupID, attributeReader["Attr1"].ToString(), attributeReader["Attr2"].ToString(), attributeReader["Attr3"].ToString(), attributeReader["AttrValue"].ToString());
                        output.Add(newRecord);
                    }
                }
            }

            return output;
        }

        /// <summary>
        /// Same as GetAttributeRecords but also restricted to rows whose Attr1 equals the given
        /// value.
        /// </summary>
        internal static System.Collections.Generic.List<FullAttributeRecord> LookupAttributesByAttr1(IDbConnection pplusConn, int groupId, string attr1, DateTime effectiveDate, DBSchemaVersions schemaVersion, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var output = new List<FullAttributeRecord>();
            var attributeTableFormat = GetAttributeTableFormat(pplusConn, AttributesTableType.Default, groupId, schemaVersion, cache, cacheSettings);
            var commandText = "SELECT Attr1, Attr2, Attr3, AttrValue FROM {0} WHERE GroupID = @groupId AND Attr1 = @attr1 ";

            using (var pplusCommand = pplusConn.CreateCommand())
            {
                // The table and the date clause are chosen first, and the later parameter block
                // repeats the same format test so the parameters match the SQL that was built.
                if (attributeTableFormat == AttributesTableFormat.NVarCharLimits)
                {
                    commandText = string.Format(commandText, "AttributesN");
                }
                else
                {
                    commandText = string.Format(commandText, "Attributes");
                    commandText += "AND (EffectiveDate <= @effectiveDate OR EffectiveDate IS NULL)";
                }

                pplusCommand.CommandText = commandText;
                DBFactory.AddParameterInt32(pplusCommand, "@groupId", groupId);
                if (attributeTableFormat == AttributesTableFormat.NVarCharLimits)
                {
                    // A null attr1 is sent as an empty string, so it matches empty Attr1 values
                    // rather than NULL ones; the size is 254 characters in both branches.
                    DBFactory.AddParameterUnicodeString(pplusCommand, "@attr1", attr1 ?? String.Empty, 254, false);
                }
                else
                {
                    // ANSI is used for the Attributes table and Unicode for AttributesN, which
                    // also receives no date parameter.
                    DBFactory.AddParameterAnsiString(pplusCommand, "@attr1", attr1 ?? String.Empty, 254, false);
                    DBFactory.AddParameterDate(pplusCommand, "@effectiveDate", effectiveDate);
                }
                using (var attributeReader = pplusCommand.ExecuteReader())
                {
                    while (attributeReader.Read())
                    {
                        var newRecord = new FullAttributeRecord(groupId, attributeReader["Attr1"].ToString(), attributeReader["Attr2"].ToString(), attributeReader["Attr3"].ToString(), attributeReader["AttrValue"].ToString());
                        output.Add(newRecord);
                    }
                }
            }

            return output;
        }

        internal static System.Collections.Generic.List<System.Collections.Generic.List<String>> LookupQAFilteringTableLegacy(IDbConnection pplusConn, int groupID, DBSchemaVersions schemaVersion, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // This is to help resolve legacy versus new data table format calls
            var output = LookupQAFilteringTable(pplusConn, groupID, schemaVersion, cache, cacheSettings);

            // Column count comes from the first row. A later row with fewer entries gives empty
            // strings for the missing columns, because the blank and "-" filtering in
            // LookupQAFilteringTable can leave rows of different lengths.
            if (output.Length > 0)
            {
                // Convert array of string arrays to a list of string lists, basically transposing from rows to columns
                var legacyOutput = new List<List<string>>(output[0].Length);
                // Each pass gathers position i from every row into one column list. Example: rows
                // A,B,C and D,E give columns A,D then B,E then C,"" since the second row is short;
                // entries beyond the first row's length are not carried over.
                for (int i = 0; i < output[0].Length; ++i)
                {
                    legacyOutput.Add(output.Select(qq => i < qq.Length ? qq[i] : string.Empty).ToList());
                }
                return legacyOutput; 
            }
            else
            {
                return new List<List<string>>();
            }
        }

        /// <summary>
        /// Returns the product lists for the current locale, and on schemas with product filters
        /// removes those that the filter query hides for this client, user and context.
        /// </summary>
        internal static System.Collections.Generic.List<ProductListInfo> GetProductLists(OnDemandConnection connection, int currentBrandID, bool enableTranslator, Translator translator, string configuratorImagesRelativePath, DBSchemaVersions schemaVersion, DataProviderType? providerType, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, ClientInfo client, clsUser user, WebConfiguratorContext currentContext)
        {
            var allProductLists = GetAllProductLists(connection, currentBrandID, enableTranslator, translator, configuratorImagesRelativePath, schemaVersion, cache, cacheSettings);

            // Filter down to available Product Lists only applies to schemas with product filters
            if (schemaVersion >= DBSchemaVersions.Paradigm38_ProductFilters && allProductLists.Count > 0)
            {
                // use existing method to determine which IDs are not applicable:
                var disallowedIds = GetRecordsHiddenByProductFilters(client, user, currentContext, connection, schemaVersion, providerType, cache, cacheSettings, "ProductFiltersToProductLists", "ProductListID");

                // The filter is lazy and runs once when ToList builds the returned list.
                var allowed = allProductLists.Where(x => !disallowedIds.Contains(x.ID));

                return allowed.ToList();

            }
            // A new list is returned so callers can add or remove items without changing the
            // cached list.
            return new List<ProductListInfo>(allProductLists);
        }

        /// <summary>
        /// Reads all product lists with translated text through the ProductLists cache, keyed only
        /// by the locale key.
        /// </summary>
        private static System.Collections.Generic.List<ProductListInfo> GetAllProductLists(OnDemandConnection connection, int currentBrandID, bool enableTranslator, Translator translator, string configuratorImagesRelativePath, DBSchemaVersions schemaVersion, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (schemaVersion < DBSchemaVersions.Paradigm36_Revamped)
                return new List<ProductListInfo>();   // Product Lists was only added in Paradigm 36
            
            string key = GetLocaleCacheKey(enableTranslator, translator).ToString();

            // The lambda runs only when the cache has no entry for the key; otherwise the stored
            // list is returned as is.
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductLists, key, () =>
            {
                var output = new List<ProductListInfo>();
                using (var pplusCommand = connection.Connection.CreateCommand())
                {
                    pplusCommand.CommandText = "SELECT ID, BackendName, DisplayName, TileMergeMethod, Description, ImageLocation ";
                    // Paradigm37 adds DisplayOrder and GroupName as columns 6 and 7, which the
                    // reader below reads only under the same schema test.
                    if (schemaVersion >= DBSchemaVersions.Paradigm37)
                        pplusCommand.CommandText += ",DisplayOrder, GroupName ";
                    pplusCommand.CommandText += "FROM ProductLists";

                    using (var pListReader = pplusCommand.ExecuteReader())
                    {
                        while (pListReader.Read())
                        {
                            var PListID = pListReader.GetInt32(0);

                            var descrLoc = String.Empty;
                            if (!pListReader.IsDBNull(4))
                                descrLoc = pListReader.GetString(4);

                            var imageLoc = String.Empty;
                            if (!pListReader.IsDBNull(5))
                                imageLoc = pListReader.GetString(5);

                            // Older schemas and NULL values leave the order at 0 and the group
                            // name empty.
                            int displayOrder = 0;
                            string groupName = String.Empty;
                            if (schemaVersion >= DBSchemaVersions.Paradigm37)
                            {
                                if (!pListReader.IsDBNull(6))
                                    displayOrder = pListReader.GetInt32(6);

                                if (!pListReader.IsDBNull(7))
                                    groupName = Translate(pListReader.GetString(7)
                                        , TranslationTables.DoorReaderProductList, PListID.ToString(), "GroupName"
                                        , enableTranslator, translator);
                            }

                            output.Add(new ProductListInfo
                            {
                                BrandId = currentBrandID
                                , ID = PListID
                                , BackendName = pListReader.GetString(1)
                                , DisplayName = Translate(pListReader.GetString(2), TranslationTables.DoorReaderProductList, PListID.ToString(), "DisplayName", enableTranslator, translator)
                                , TileMergeMethod = (ProductListTileMergeMethods)Convert.ToByte(pListReader[3])
                                , Description = Translate(descrLoc, TranslationTables.DoorReaderProductList, PListID.ToString(), "Description", enableTranslator, translator)
                                , ImageLocation = Translate(imageLoc, TranslationTables.DoorReaderProductList, PListID.ToString(), "ImageLocation", enableTranslator, translator)
                                , ConfiguratorImagesRelativePath = configuratorImagesRelativePath
                                , DisplayOrder = displayOrder
                                , GroupName = groupName
                            });
                        }
                    }
                }

                return output;
            });
        }

        /// <summary>
        /// Returns the questions of a product list together with either all its tiles or the single
        /// tile named by productListTileBackendName, served from the ProductLists cache.
        /// </summary>
        internal static void LoadProductListUnfiltered(int productListID, string productListTileBackendName, out List<ProductListTile> tiles
            , out List<ProductListQuestion> questions, OnDemandConnection pplusConn
            , DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion
            , WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings
            , bool enableTranslator, Translator translator, int currentBrandID, string configuratorImagesRelativePath)
        {
            if (schemaVersion < DBSchemaVersions.Paradigm36_Revamped)
            {
                tiles = new List<ProductListTile>();
                questions = new List<ProductListQuestion>();
                return;
            }

            // The key combines locale and list ID, plus the tile name when given, so a whole-list
            // load and a single-tile load of the same list are cached separately.
            var cacheKey = GetLocaleCacheKey(enableTranslator, translator).ToString()
                + DataAccessStatic.KeySeparator
                + productListID.ToString();
            if (productListTileBackendName != null)
                cacheKey += DataAccessStatic.KeySeparator + productListTileBackendName;

            // The cached value is a tuple of both lists so one cache entry covers both out
            // parameters.
            var result = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductLists, cacheKey,
                () => 
                {
                    List<ProductListTile> tilesUncached;
                    List<ProductListQuestion> questionsUncached;
                    LoadProductListUnfilteredUncached(productListID, productListTileBackendName, out tilesUncached, out questionsUncached, pplusConn
                        , localDataProviderType, schemaVersion, enableTranslator, translator, currentBrandID, configuratorImagesRelativePath);
                    return new Tuple<List<ProductListTile>, List<ProductListQuestion>>(tilesUncached, questionsUncached);
                });
            // Both lists are copied, so callers can add or remove items without changing the
            // cached entry.
            tiles = new List<ProductListTile>(result.Item1);
            questions = new List<ProductListQuestion>(result.Item2);
        }

        /// <summary>
        /// Does the database work for LoadProductListUnfiltered: questions always come from the
        /// list, then either every tile with all answer mappings or one tile with only that tile's
        /// mappings, which GetProductListTileAnswerMappings attaches to the question objects.
        /// </summary>
        private static void LoadProductListUnfilteredUncached(int productListID, string productListTileBackendName, out List<ProductListTile> tiles
            , out List<ProductListQuestion> questions, OnDemandConnection pplusConn
            , DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, bool enableTranslator, Translator translator, int currentBrandID, string configuratorImagesRelativePath)
        {
            if (schemaVersion < DBSchemaVersions.Paradigm36_Revamped)
            {
                tiles = new List<ProductListTile>();
                questions = new List<ProductListQuestion>();
                return;
            }

            // this is pretty fast, do not need to optimize
            questions = GetProductListQuestions(pplusConn.Connection, localDataProviderType, productListID, enableTranslator, translator);

            // A null tile name means the whole list; the mapping call then gets null for the tile
            // ID.
            if (productListTileBackendName == null)
            {
                tiles = GetProductListTiles(pplusConn.Connection, localDataProviderType, productListID, currentBrandID, configuratorImagesRelativePath, enableTranslator, translator, schemaVersion);
                GetProductListTileAnswerMappings(questions, productListID, null, pplusConn, localDataProviderType);
            }
            else
            {
                var tile = GetProductListTile(pplusConn.Connection, localDataProviderType, productListID, productListTileBackendName, currentBrandID, configuratorImagesRelativePath, enableTranslator, translator, schemaVersion);
                tiles = new List<ProductListTile>();
                // If the named tile does not exist, tiles is empty and the questions come back
                // without any answer mappings.
                if (tile != null)
                {
                    tiles.Add(tile);
                    GetProductListTileAnswerMappings(questions, productListID, tile.Id, pplusConn, localDataProviderType);
                }
            }
        }

        /// <summary>
        /// Returns the IDs of tiles in a product list linked to any keyword containing the text,
        /// using the ProductListKeywords cache.
        /// </summary>
        internal static HashSet<int> GetProductListTilesMatchingKeywordText(int productListId, string textToMatch,
            OnDemandConnection conn, DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, bool enableTranslator
            , WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Keywords exist only from Paradigm39_MaterialNumber, and blank text returns an empty
            // set without touching the cache.
            if (schemaVersion < DBSchemaVersions.Paradigm39_MaterialNumber)
                return new HashSet<int>();

            if (String.IsNullOrWhiteSpace(textToMatch))
                return new HashSet<int>();

            // The key includes the search text itself, so each distinct query string gets its own
            // cache entry; the locale part is built with a null translator.
            var cacheKey = String.Join(KeySeparator, "TilesForText", productListId, GetLocaleCacheKey(enableTranslator, null), textToMatch);
            return DataAccessStatic.RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductListKeywords, cacheKey,
                () =>
                {
                    var keywords = GetProductListKeywords(productListId, conn, localDataProviderType, schemaVersion, enableTranslator, cache, cacheSettings);
                    var tileKeywordMap = GetProductListTilesKeywordMapping(productListId, conn, localDataProviderType, schemaVersion, cache, cacheSettings);
                    var matchingTileIDs = new HashSet<int>();
                    foreach (var k in keywords)
                    {
                        // Matching is a case-insensitive substring test in the current culture, so
                        // "oak" matches a keyword "Red Oak".
                        if (k.Item2.IndexOf(textToMatch, StringComparison.CurrentCultureIgnoreCase) >= 0)
                        {
                            List<int> tileIds;
                            // The keyword's first item is the key into the tile map; keywords with
                            // no tiles mapped add nothing, and UnionWith removes duplicate tile
                            // IDs.
                            if (tileKeywordMap.TryGetValue(k.Item1, out tileIds))
                                matchingTileIDs.UnionWith(tileIds);
                        }
                    }
                    return matchingTileIDs;
                }
            );
        }

    }
}
