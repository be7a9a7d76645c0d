/*
 * Reads door models, series data, configurator attribute tables and product lists through ADO.NET
 * commands on a connection the caller supplies and keeps open. Each method first checks the schema
 * version and returns null, zero or an empty collection when the schema predates the tables it
 * needs. Display text goes through Translate, keyed by table, record ID and column name. The
 * attribute lookups ask GetAttributeTableFormat whether to read the AttributesN table or the
 * Attributes table, and only the Attributes path filters by effective date. Product list and tile
 * loads go through RunCachedLookup with keys built from GetLocaleCacheKey, and callers get new
 * lists built from the returned ones.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

using TormeVex;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;
using WeltaRia.DoorModels;
using ZALDETIA.User;

using IDbConnection = System.Data.IDbConnection;

namespace WeltaRia.Data
{
    /// <summary>
    /// Provides internal static methods to do common database operations against a connection that is provided to these methods.
    /// This is a temporary static class until <see cref="RemoteOltpDataAccess"/> and <see cref="LocalFileDataAccess"/> are joined together.
    /// </summary>
    /// <remarks>
    /// Some method names have a retrieval keyword (Get or Load) in them already, however we are still including a descriptor suffix (the VERB) since
    /// many of these methods don't cleanly fit into this new Data Access Layer architecture and are just a bunch of random methods that pertain to
    /// number of different operations that the application needs to do against the database.
    /// </remarks>
    internal partial class DataAccessStatic
    {
        #region Door Model

        /// <summary>
        /// Builds one DoorModel by backend name in up to three steps. The first query reads the
        /// model row. When presets are wanted, the second reads its presets and the third reads the
        /// size ranges, which are attached to those presets. The presets are then sorted by
        /// SortOrder.
        /// </summary>
        internal static DoorModel GetDoorModel(IDbConnection connection
            , DataProviderType? providerType
            , DBSchemaVersions schemaVersion
            , string backendName
            , bool loadPresets
            , bool enableTranslator
            , Translator translator)
        {
            // DoorModels and its preset tables are only read from SchemaV9_5 on, so older
            // databases get null rather than a query error.
            if (schemaVersion < DBSchemaVersions.SchemaV9_5)
            {
                return null;
            }

            DoorModel result = null;
            // presetListID stays 0 unless a model row is found with a non-null PresetListID. This
            // is what keeps the preset block below from running when result is still null.
            int presetListID = 0;

            using (IDbCommand cmd = connection.CreateCommand())
            {
                // From SchemaV10_2 the backend name is bound as a Unicode parameter, and on older
                // schemas as an ANSI one, both with length 50.
                if (schemaVersion >= DBSchemaVersions.SchemaV10_2)
                {
                    DBFactory.AddParameterUnicodeString(cmd, "@BackendName", backendName, 50, true);
                }
                else
                {
                    DBFactory.AddParameterAnsiString(cmd, "@BackendName", backendName, 50, true);
                }

                cmd.CommandText = "select ID, DisplayName, PresetListID from DoorModels where BackendName = @BackendName";
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    // Only the first matching row is used. If no row matches, result stays null
                    // and is returned as is.
                    if (reader.Read())
                    {
                        result = new DoorModel
                            {
                                ID = reader.GetInt32(0),
                                DisplayName = reader.GetString(1),
                                BackendName = backendName
                            };

                        // The translation lookup key is the model's numeric ID as text, so a model
                        // with ID 17 is looked up under "17" in the DoorModels table.
                        result.DisplayName = Translate(result.DisplayName, TranslationTables.DoorModels,
                                                       result.ID.ToString(), "DisplayName", enableTranslator, translator);

                        // PresetListID is nullable in the table. A null leaves presetListID at 0,
                        // which means the model has no presets.
                        if (!reader.IsDBNull(2))
                        {
                            presetListID = reader.GetInt32(2);
                        }
                    }
                }
            }

            // result is not null here, because presetListID can only be above 0 after a model row
            // was read.
            if (loadPresets && presetListID > 0)
            {
                result.Presets = new DoorModelPresetList();

                // Indexes each preset by its ID so the size-range pass can find its preset.
                // Dictionary.Add throws if the query returns the same preset ID twice.
                Dictionary<int, DoorModelPreset> presetSet = new Dictionary<int, DoorModelPreset>();

                using (IDbCommand cmd = connection.CreateCommand())
                {
                    DBFactory.AddParameterInt32(cmd, "@PresetListID", presetListID);

                    //Retrieve all of the basic properties of the preset and the question and
                    //answer that the preset is indexed on.  Then use the SubUnitPathID to lookup
                    //the actual sub-unit path (stored as a pipe delimited string).
                    cmd.CommandText = @"
select p.ID, p.SortOrder, p.IsCommonQuestion, su.DelimitedPath
, q.QuestionLevel, q.QuestionGroupBackendName, q.QuestionBackendName, a.AnswerValue
from ((Presets p
inner join PresetQuestions q on p.PresetQuestionID = q.ID)
inner join PresetAnswers a on p.PresetAnswerID = a.ID)
left join PresetSubUnitPaths su on p.SubUnitPathID = su.ID
where p.PresetListID = @PresetListID
";
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // SubUnitPath is split on '|', so a stored path "Frame|Sash|Glass"
                            // becomes a three-element array. A preset with no path row from the
                            // left join gets null instead. Level is read through Convert.ToInt32,
                            // so the column's integer type does not need to match GetInt32
                            // exactly. A null QuestionGroupBackendName stays null.
                            DoorModelPreset preset = new DoorModelPreset
                            {
                                ID = reader.GetInt32(0),
                                SortOrder = reader.GetInt32(1),
                                IsCommonQuestion = reader.GetBoolean(2),

                                SubUnitPath = reader.IsDBNull(3) ? null : reader.GetString(3).Split(new char[] { '|' }),

                                Level = (PresetQuestionLevels)Convert.ToInt32(reader[4]),
                                QuestionGroupBackendName = reader.IsDBNull(5) ? null : reader.GetString(5),
                                QuestionBackendName = reader.GetString(6),

                                AnswerValue = reader.GetString(7)
                            };

                            // The same preset object goes into both the dictionary and
                            // result.Presets, so ranges added through the dictionary later show up
                            // on the returned model.
                            presetSet.Add(preset.ID, preset);
                            result.Presets.Add(preset);
                        }
                    }
                }

                //Retrieve Size Ranges for the presets of this model.  Since the SQL language can handle joining
                //tables with null foreign keys, we have to look-up the size ranges separately and then assign
                //them to the appropriate preset.
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    // Ranges are selected by door model ID, not by preset list. A range whose
                    // PresetID is not among the presets loaded above finds no match at the
                    // TryGetValue check and is dropped.
                    DBFactory.AddParameterInt32(cmd, "@DoorModelID", result.ID);

                    cmd.CommandText = @"
select r.PresetID, r.RangeDimension
, r.LowerBound, r.UpperBound, r.IncludeLowerBound, r.IncludeUpperBound
, r.AnswerCalculation, a.AnswerValue, r.OffsetValue
from DoorModelPresetRanges r
left join PresetAnswers a on r.PresetAnswerID = a.ID
where r.DoorModelID = @DoorModelID
";
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Despite its name, this holds the range row's PresetID and is used
                            // only to find the owning preset in presetSet.
                            int doorId = reader.GetInt32(0);
                            // A null bound is widened to the float extreme so the range is open on
                            // that side. For example, LowerBound null with UpperBound 36 gives
                            // float.MinValue to 36. A null offset becomes 0, and AnswerFixedValue
                            // is null when the range has no linked answer.
                            DoorModelPresetRange range = new DoorModelPresetRange
                                {
                                    Dimension = (DoorModelDimensions)Convert.ToInt32(reader[1]),

                                    LowerBound = reader.IsDBNull(2) ? float.MinValue : reader.GetFloat(2),
                                    UpperBound = reader.IsDBNull(3) ? float.MaxValue : reader.GetFloat(3),

                                    IncludeLowerBound = reader.GetBoolean(4),
                                    IncludeUpperBound = reader.GetBoolean(5),

                                    AnswerCalculation = (DoorModelAnswerCalculations)Convert.ToInt32(reader[6]),
                                    AnswerFixedValue = reader.IsDBNull(7) ? null : reader.GetString(7),
                                    AnswerOffset = reader.IsDBNull(8) ? 0f : reader.GetFloat(8)
                                };

                            DoorModelPreset p;
                            if (presetSet.TryGetValue(doorId, out p))
                            {
                                // SizeRanges is created only when the first range arrives, so
                                // presets without ranges keep a null SizeRanges rather than an
                                // empty list.
                                if (p.SizeRanges == null)
                                {
                                    p.SizeRanges = new DoorModelPresetRangeList();
                                }

                                p.SizeRanges.Add(range);
                            }
                        }
                    }
                }

                // Presets come back from the query in no set order and are ordered by SortOrder
                // here. List.Sort is not stable, so presets with equal SortOrder may end up in any
                // relative order.
                result.Presets.Sort(delegate(DoorModelPreset x, DoorModelPreset y)
                    {
                        return x.SortOrder.CompareTo(y.SortOrder);
                    });
            }

            // When presets were not requested, or the model has no preset list, Presets is left as
            // the DoorModel object sets it.
            return result;
        }
        #endregion

        #region Series
        /// <summary>
        /// Returns the image location of the series template for a window set, and passes that
        /// series ID out through iSeriesID. Both are left at their empty defaults when the schema
        /// is older or no template matches.
        /// </summary>
        internal static string GetSeriesImage(IDbConnection Connection, int WSID, out int iSeriesID, DBSchemaVersions SchemaVersion)
        {
            string result = string.Empty;

            // iSeriesID is an out parameter, so it must be set on every path, including the early
            // schema case.
            iSeriesID = 0;
            if (SchemaVersion >= DBSchemaVersions.SchemaV8_3)
            {
                string sCmd = "SELECT ID, ImageLocation FROM Templates";
                // The subquery resolves the window set to its seriesID, and the outer query keeps
                // only Templates rows of the SERIES type with that ID.
                sCmd += " WHERE Type = @Type AND ID = (SELECT seriesID FROM WindowSets WHERE WindowSetID = @WSID)";
                using (IDbCommand cmdImage = Connection.CreateCommand())
                {
                    cmdImage.CommandText = sCmd;
                    IDbDataParameter parType = cmdImage.CreateParameter();
                    parType.DbType = DbType.Int32;
                    // Parameter names here are given without the '@' prefix, while the SQL text
                    // uses @Type and @WSID.
                    parType.ParameterName = "Type";
                    parType.Value = (int)ItemType.SERIES;
                    cmdImage.Parameters.Add(parType);

                    IDbDataParameter parWSID = cmdImage.CreateParameter();
                    parWSID.DbType = DbType.Int32;
                    parWSID.ParameterName = "WSID";
                    parWSID.Value = WSID;
                    cmdImage.Parameters.Add(parWSID);

                    using (IDataReader reader = cmdImage.ExecuteReader())
                    {
                        // Every row overwrites the outputs, so if several rows came back the last
                        // one read would win.
                        while (reader.Read())
                        {
                            iSeriesID = Convert.ToInt32(reader["ID"]);
                            // A null ImageLocation leaves the result as an empty string, but
                            // iSeriesID is still set from that row.
                            if (reader["ImageLocation"] != System.DBNull.Value)
                                result = reader["ImageLocation"].ToString();
                        }
                    }
                }
            }

            return result;
        }
        #endregion Series

        #region Series Family
        /// <summary>
        /// Loads every SERIESFAMILY template into a dictionary keyed by template ID, with
        /// translated display names. An empty dictionary is returned for schemas before SchemaV8_9.
        /// </summary>
        internal static Dictionary<int, Template> GetSeriesFamilyCache(IDbConnection connection, DBSchemaVersions schemaVersion,
                                                                       bool enableTranslator, Translator translator)
        {
            Dictionary<int, Template> list = new Dictionary<int, Template>();
            if (schemaVersion < DBSchemaVersions.SchemaV8_9)
                return list;

            using (System.Data.IDbCommand cmdQuery = connection.CreateCommand())
            {
                // ORDER BY DisplayName sorts the rows as read, but Dictionary does not promise to
                // enumerate in insertion order, so callers should not rely on that ordering.
                string sCmd = "SELECT ID, DisplayName, ImageLocation, BackendName FROM Templates WHERE Type = @Type ORDER BY DisplayName";
                cmdQuery.CommandText = sCmd;
                System.Data.IDbDataParameter parType = cmdQuery.CreateParameter();
                parType.DbType = System.Data.DbType.Int32;
                parType.ParameterName = "Type";
                parType.Value = (int)ItemType.SERIESFAMILY;
                cmdQuery.Parameters.Add(parType);

                using (System.Data.IDataReader readQ = cmdQuery.ExecuteReader())
                {
                    while (readQ.Read())
                    {
                        Template lQA = new Template();
                        lQA.ID = Convert.ToInt32(readQ["ID"]);
                        if (!Convert.IsDBNull(readQ["ImageLocation"]))
                        {
                            lQA.ImagePath = readQ["ImageLocation"].ToString();
                        }

                        // The translation key joins the item type number and the template ID with
                        // an underscore. Template ID 12 is looked up as "<SERIESFAMILY value>_12"
                        // in the Templates table. The invariant culture keeps the digits the same
                        // under any current culture.
                        lQA.DisplayName = Translate(readQ["DisplayName"].ToString(), TranslationTables.Templates, string.Format(CultureInfo.InvariantCulture, "{0}_{1}", (int)ItemType.SERIESFAMILY, lQA.ID), "DisplayName", enableTranslator, translator);
                        lQA.BackendName = readQ["BackendName"].ToString();
                        // When an ID repeats, the first row read is kept and later rows with that
                        // ID are ignored.
                        if (!list.ContainsKey(lQA.ID))
                        {
                            list.Add(lQA.ID, lQA);
                        }
                    }
                }//reader
            }//cmdQuery
            return list;
        }

        /// <summary>
        /// Maps a window set to its series family through the window set's SeriesID. It returns 0
        /// for schemas before SchemaV8_9, when no mapping row exists, or when SeriesFamilyID is
        /// null.
        /// </summary>
        internal static int GetSeriesFamilyIDForWindowSet(IDbConnection connection, DBSchemaVersions schemaVersion, int windowsetID)
        {
            int iFamID = 0;
            if (schemaVersion >= DBSchemaVersions.SchemaV8_9)
            {
                using (System.Data.IDbCommand cmdQuery = connection.CreateCommand())
                {
                    string sCmd = "SELECT SeriesFamilyID FROM SeriesToSeriesFamily INNER JOIN Windowsets ON Windowsets.SeriesID = SeriesToSeriesFamily.SeriesID WHERE WindowsetID = @WindowsetID";
                    cmdQuery.CommandText = sCmd;
                    System.Data.IDbDataParameter parType = cmdQuery.CreateParameter();
                    parType.DbType = System.Data.DbType.Int32;
                    parType.ParameterName = "@WindowsetID";
                    parType.Value = windowsetID;
                    cmdQuery.Parameters.Add(parType);

                    using (System.Data.IDataReader readQ = cmdQuery.ExecuteReader())
                    {
                        // Only the first row is read. If a series belongs to several families, the
                        // family returned depends on the row order the database produces.
                        if (readQ.Read())
                        {
                            if (!Convert.IsDBNull(readQ["SeriesFamilyID"]))
                            {
                                iFamID = Convert.ToInt32(readQ["SeriesFamilyID"]);
                            }
                        }
                    }//reader
                }//cmdQuery
            }//check version
            return iFamID;
        }


        #endregion Series Family

        #region Configurator Tables

        /// <summary>
        /// Reads the configurator attribute rows for a group and flattens each into a string array.
        /// The pieces of Attr1, Attr2 and Attr3 are interleaved, AttrValue is added last, and empty
        /// and "-" cells are dropped. No effective-date filter is applied in either table format.
        /// </summary>
        internal static string[][] LookupQAFilteringTable(IDbConnection pplusConn, int groupID, DBSchemaVersions schemaVersion,
                                                          FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            List<string[]> result = new List<string[]>();
            // {0} is filled with the table name chosen from the group's attribute table format.
            const string attributesTableQuery = "SELECT Attr1, Attr2, Attr3, AttrValue FROM {0} WHERE GroupID = @GroupID";

            //don't use (high level) Type Constants here, use the underlying type
            AttributesTableFormat tableFormat = GetAttributeTableFormat(pplusConn, AttributesTableType.Configurator, groupID, schemaVersion, cache, cacheSettings);

            // GetAttributeTableFormat is given the configurator table type and the cache settings,
            // so the table choice is made per group.
            string commandText = attributesTableQuery;
            if (tableFormat == AttributesTableFormat.New)
            {
                //no effective date/ end diate
                commandText = string.Format(commandText, "AttributesN");
            }
            else
            {
                commandText = string.Format(commandText, "Attributes");
            }

            using (IDbCommand cmdAttr = pplusConn.CreateCommand())
            {
                cmdAttr.CommandText = commandText;
                DBFactory.AddParameterInt32(cmdAttr, "@GroupID", groupID);

                using (IDataReader readAttr = cmdAttr.ExecuteReader())
                {
                    while (readAttr.Read())
                    {
                        var row = new List<String>();

                        // Each attribute column can hold several values joined by "||". A null
                        // column becomes an empty string through DBNull.ToString, which splits to
                        // a single empty element.
                        var attr1 = readAttr["Attr1"].ToString().Split(new[] { "||" }, StringSplitOptions.None);
                        var attr2 = readAttr["Attr2"].ToString().Split(new[] { "||" }, StringSplitOptions.None);
                        var attr3 = readAttr["Attr3"].ToString().Split(new[] { "||" }, StringSplitOptions.None);

                        // Walks the Attr1 pieces and takes the matching Attr2 and Attr3 piece at
                        // each position, so Attr2 and Attr3 pieces beyond Attr1's count are never
                        // read. For example, Attr1 "A||B", Attr2 "1||2" and an empty Attr3 give A,
                        // 1, "", B, 2.
                        for (int i = 0; i < attr1.Length; ++i)
                        {
                            row.Add(attr1[i]);
                            if (i < attr2.Length)
                                row.Add(attr2[i]);
                            if (i < attr3.Length)
                                row.Add(attr3[i]);
                        }

                        // AttrValue is always the last element before filtering. Continuing the
                        // example, value "X" gives A, 1, "", B, 2, X.
                        row.Add(readAttr["AttrValue"].ToString());

                        // Drops empty and "-" cells, so the example row becomes [A, 1, B, 2, X].
                        // Rows can therefore differ in length, which LookupQAFilteringTableLegacy
                        // has to handle.
                        result.Add(row.Where(val => val != String.Empty && val != "-").ToArray());
                    }
                }
            }

            // A group with no rows gives an empty outer array, not null.
            return result.ToArray();
        }

        /// <summary>
        /// Returns every attribute record of a group as FullAttributeRecord objects, without
        /// splitting the "||" values. For the Attributes table format, only records effective on
        /// the given date are kept.
        /// </summary>
        internal static List<FullAttributeRecord> GetAttributeRecords(IDbConnection pplusConn, int groupID, DateTime effectiveDate,
                                                                      DBSchemaVersions schemaVersion, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            List<FullAttributeRecord> result = new List<FullAttributeRecord>();
            //don't use (high level) Type Constants here, use the underlying type
            AttributesTableFormat tableFormat = GetAttributeTableFormat(pplusConn, AttributesTableType.Configurator, groupID, schemaVersion, cache, cacheSettings);

            // The trailing space lets the date clause be appended directly without running into
            // "@groupId".
            string strQueryTemplate = "SELECT Attr1, Attr2, Attr3, AttrValue FROM {0} WHERE GroupID = @groupId ";
            using (System.Data.IDbCommand cmd = pplusConn.CreateCommand())
            {
                DBFactory.AddParameterInt32(cmd, "@groupId", groupID);
                if (tableFormat == AttributesTableFormat.New)
                {
                    strQueryTemplate = string.Format(CultureInfo.InvariantCulture, strQueryTemplate, "AttributesN");
                }
                else
                {
                    strQueryTemplate = string.Format(CultureInfo.InvariantCulture, strQueryTemplate, "Attributes");
                    // Keeps rows already in effect on effectiveDate, and rows with no effective
                    // date at all, which count as always in effect. Only the Attributes table has
                    // this column, so the AttributesN path skips the clause and its parameter.
                    strQueryTemplate += "AND (EffectiveDate <= @effectiveDate OR EffectiveDate IS NULL)";
                    DBFactory.AddParameterDate(cmd, "@effectiveDate", effectiveDate);
                }

                cmd.CommandText = strQueryTemplate;

                using (System.Data.IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read()) {
                        // Null columns reach the record as empty strings through ToString.
                        FullAttributeRecord record = new FullAttributeRecord(groupID, reader["Attr1"].ToString(), reader["Attr2"].ToString(), reader["Attr3"].ToString(), reader["AttrValue"].ToString());
                        result.Add(record);
                    }
                }
            }


            return result;
        }

        /// <summary>
        /// Like GetAttributeRecords, but narrowed to rows whose Attr1 equals the given value
        /// exactly. The string parameter's type follows the table format.
        /// </summary>
        internal static List<FullAttributeRecord> LookupAttributesByAttr1(IDbConnection pplusConn, int groupId, string attr1,
                                                                  DateTime effectiveDate, DBSchemaVersions schemaVersion,
                                                                  FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            List<FullAttributeRecord> result = new List<FullAttributeRecord>();

            string strQueryTemplate = "SELECT Attr1, Attr2, Attr3, AttrValue FROM {0} WHERE GroupID = @groupId AND Attr1 = @attr1 ";

            //don't use (high level) Type Constants here, use the underlying type
            var tableFormat = GetAttributeTableFormat(pplusConn, AttributesTableType.Configurator, groupId, schemaVersion, cache, cacheSettings);
            using (System.Data.IDbCommand cmd = pplusConn.CreateCommand())
            {
                // The same format test is made twice, once to build the SQL and once to bind
                // parameters, so both branches must be kept in step when either is changed.
                if (tableFormat == AttributesTableFormat.New)
                {
                    //no effective date/ end date and Unicode strings everywhere
                    strQueryTemplate = string.Format(CultureInfo.InvariantCulture, strQueryTemplate, "AttributesN");
                }
                else
                {
                    strQueryTemplate = string.Format(CultureInfo.InvariantCulture, strQueryTemplate, "Attributes");
                    strQueryTemplate += "AND (EffectiveDate <= @effectiveDate OR EffectiveDate IS NULL)";
                }

                cmd.CommandText = strQueryTemplate;
                // Parameters are added in the order they appear in the SQL (@groupId, @attr1,
                // @effectiveDate), which matters for providers that bind by position.
                DBFactory.AddParameterInt32(cmd, "@groupId", groupId);
                if (tableFormat == AttributesTableFormat.New)
                {
                    // A null attr1 is bound as an empty string, so it matches only rows whose
                    // Attr1 is empty, not rows where it is null. The parameter is Unicode for
                    // AttributesN and ANSI for Attributes, both with length 254.
                    DBFactory.AddParameterUnicodeString(cmd, "@attr1", attr1 ?? string.Empty, 254, false);
                }
                else
                {
                    DBFactory.AddParameterAnsiString(cmd, "@attr1", attr1 ?? string.Empty, 254, false);
                    DBFactory.AddParameterDate(cmd, "@effectiveDate", effectiveDate);
                }

                using (System.Data.IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        FullAttributeRecord record = new FullAttributeRecord(groupId, reader["Attr1"].ToString(), reader["Attr2"].ToString(), reader["Attr3"].ToString(), reader["AttrValue"].ToString());
                        result.Add(record);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Turns the row arrays from LookupQAFilteringTable into columns, so each inner list holds
        /// one position taken across every row.
        /// </summary>
        internal static List<List<string>> LookupQAFilteringTableLegacy(IDbConnection pplusConn, int groupID,
                                                                        DBSchemaVersions schemaVersion, FENMEROObjectCache cache,
                                                                        DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // When there are no rows, this empty list is returned unchanged.
            List<List<string>> result = new List<List<string>>();

            string[][] resultArray = LookupQAFilteringTable(pplusConn, groupID, schemaVersion, cache, cacheSettings);

            if (resultArray.Length > 0)
            {
                // The first row's length sets the column count. A later row shorter than that
                // gives empty strings for the missing columns, which can happen because empty and
                // "-" cells are removed per row.
                result = new List<List<string>>(resultArray[0].Length);

                // ToList runs inside each loop step because the lambda captures index, and a
                // deferred query would read the wrong index later. With rows [A,1,X] and [B,2],
                // the result is [A,B], [1,2], [X,""]. Cells a row has beyond the first row's
                // length are not copied.
                for (int index = 0; index < resultArray[0].Length; ++index)
                    result.Add(resultArray.Select(qq => index < qq.Length ? qq[index] : string.Empty).ToList<string>());
            }


            return result;
        }

        #endregion Configurator Tables

        #region ProductLists

        /// <summary>
        /// Returns the product lists visible to the given client, user and context. From
        /// SchemaV10_7, lists whose IDs appear in the ProductFiltersToProductLists hidden set are
        /// removed from the cached full list.
        /// </summary>
        internal static List<ProductListInfo> GetProductLists(OnDemandConnection connection, int currentBrandID, bool enableTranslator,
                                                      Translator translator, string configuratorImagesRelativePath,
                                                      DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache,
                                                      DataAccessCacheTimeToLiveSettings cacheSettings, ClientInfo client, clsUser user, WebConfiguratorContext currentContext)
        {
            var result = GetAllProductLists(connection, currentBrandID, enableTranslator, translator, configuratorImagesRelativePath, schemaVersion, cache, cacheSettings);

            if ((int)schemaVersion >= (int)DBSchemaVersions.SchemaV10_7 && result.Count > 0)
            {
                // The table and column names tell GetRecordsHiddenByProductFilters which link
                // table and key column to read hidden product list IDs from.
                var hiddenIds = GetRecordsHiddenByProductFilters(client, user, currentContext, connection, schemaVersion, providerType, cache, cacheSettings,
                        "ProductFiltersToProductLists", "ProductListID");

                // Where plus ToList builds a new list, so the list returned by GetAllProductLists
                // is not changed by the filtering.
                return
                    result.Where(x => hiddenIds.Contains(x.ID) == false).ToList();
            }
            else
            {
                // Older schemas, or an empty result, skip filtering. A new list is still returned
                // so callers can change it without touching the list GetAllProductLists returned.
                return new List<ProductListInfo>(result);
            }
        }

        /// <summary>
        /// SQL Server CE can't deal with the giant nested query in GetProductListsFiltered so we split it up into two calls.
        /// </summary>
        /// <returns>All Product Lists Product lists are translated and cached for sixteen hours (the server default) or by default, afterwards the cache is cleared.</returns>
        private static List<ProductListInfo> GetAllProductLists(OnDemandConnection connection, int currentBrandID, bool enableTranslator,
                                                        Translator translator, string configuratorImagesRelativePath,
                                                        DBSchemaVersions schemaVersion, FENMEROObjectCache cache,
                                                        DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // ProductLists exists only from SchemaV9_5, so older databases get an empty list and
            // nothing is cached.
            if (schemaVersion < DBSchemaVersions.SchemaV9_5)
            {
                return new List<ProductListInfo>();
            }

            // The key is only the locale part, so each translation locale has its own cached copy
            // of the translated lists.
            string cacheKey = GetLocaleCacheKey(enableTranslator, translator).ToString();

            // The delegate holds the actual database read. RunCachedLookup is given the
            // ProductLists cache type and the key, and decides when the delegate runs.
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductLists, cacheKey,
                                   delegate
                                   {
                                       List<ProductListInfo> result = new List<ProductListInfo>();

                                       using (IDbCommand cmd = connection.Connection.CreateCommand())
                                       {
                                           cmd.CommandText =
                                               "SELECT ID, BackendName, DisplayName, TileMergeMethod, Description, ImageLocation ";
                                           // DisplayOrder and GroupName exist only from
                                           // SchemaV10_4. They are appended as ordinals 6 and 7,
                                           // which the reads below depend on.
                                           if (schemaVersion >= DBSchemaVersions.SchemaV10_4)
                                           {
                                               cmd.CommandText += ",DisplayOrder, GroupName ";
                                           }
                                           cmd.CommandText += "FROM ProductLists";

                                           using (IDataReader reader = cmd.ExecuteReader())
                                           {
                                               while (reader.Read())
                                               {
                                                   int listID = reader.GetInt32(0);

                                                   // Null Description and ImageLocation become empty
                                                   // strings before translation, so Translate always
                                                   // gets a string.
                                                   string desc = string.Empty;
                                                   if (!reader.IsDBNull(4))
                                                   {
                                                       desc = reader.GetString(4);
                                                   }

                                                   string imagePath = string.Empty;
                                                   if (!reader.IsDBNull(5))
                                                   {
                                                       imagePath = reader.GetString(5);
                                                   }

                                                   int displayOrder = 0;
                                                   string group = string.Empty;
                                                   // Without the SchemaV10_4 columns, displayOrder
                                                   // stays 0 and the group name stays empty. A null
                                                   // GroupName also stays empty, and a present one is
                                                   // translated under the list's ID.
                                                   if (schemaVersion >= DBSchemaVersions.SchemaV10_4)
                                                   {
                                                       if (!reader.IsDBNull(6))
                                                       {
                                                           displayOrder = reader.GetInt32(6);
                                                       }
                                                       if (!reader.IsDBNull(7))
                                                       {
                                                           group = Translate(reader.GetString(7), TranslationTables.ProductLists,
                                                                         listID.ToString(), "GroupName", enableTranslator, translator);
                                                       }
                                                   }

                                                   // TileMergeMethod is read by column name and
                                                   // converted, so its integer type need not match
                                                   // exactly. The display name, description and image
                                                   // location are each translated under the list ID,
                                                   // with the column name as the field.
                                                   result.Add(new ProductListInfo
                                                       {
                                                           BrandId= currentBrandID,
                                                           ID = listID,
                                                           BackendName = reader.GetString(1),
                                                           DisplayName = Translate(reader.GetString(2), TranslationTables.ProductLists,
                                                                                   listID.ToString(), "DisplayName",
                                                                                   enableTranslator, translator),
                                                           TileMergeMethod =
                                                               (ProductListTileMergeMethods)
                                                               Convert.ToInt32(reader["TileMergeMethod"]),
                                                           Description = Translate(desc, TranslationTables.ProductLists,
                                                                                   listID.ToString(), "Description",
                                                                                   enableTranslator, translator),
                                                           ImageLocation = Translate(imagePath, TranslationTables.ProductLists,
                                                                                     listID.ToString(), "ImageLocation",
                                                                                     enableTranslator, translator),
                                                           ConfiguratorImagesRelativePath = configuratorImagesRelativePath,
                                                           DisplayOrder = displayOrder,
                                                           GroupName = group
                                                       });
                                               }
                                           }
                                       }

                                       return result;
                                   });
        }

        /// <summary>
        /// This method loads <see cref="ProductListTile"/> objects without filtering.  Optionally you can load a single product list tile
        /// by specifying <paramref name="productListTileBackendName"/>.
        /// The product list tiles and their associated questions are cached for sixteen hours (the server default) or by default, afterwards the cache is cleared.
        /// </summary>
        /// <seealso cref="ProductListTile"/>
        internal static void LoadProductListUnfiltered(Int32 productListID, string productListTileBackendName,
                                                       out List<ProductListTile> tiles, out List<ProductListQuestion> questions,
                                                       OnDemandConnection pplusConn, DataProviderType? localDataProviderType,
                                                       DBSchemaVersions schemaVersion, FENMEROObjectCache cache,
                                                       DataAccessCacheTimeToLiveSettings cacheSettings, bool enableTranslator, Translator translator,
                                                       Int32 currentBrandID, string configuratorImagesRelativePath)
        {
            // Returns empty lists without caching for schemas before SchemaV9_5. Out parameters
            // must be set before returning.
            if (schemaVersion < DBSchemaVersions.SchemaV9_5)
            {
                tiles = new List<ProductListTile>();
                questions = new List<ProductListQuestion>();

                return;
            }

            //By using the productListID in the cacheKey we are taking advantage of the cache clearing
            //event on a Product List edit.  Therefore any changes to a Product List or its Product Tiles
            //or their answer mappings will combine to invalidate this entry in the cache.
            string cacheKey = GetLocaleCacheKey(enableTranslator, translator).ToString() + KeySeparator + productListID.ToString();

            // A single-tile request gets its own entry, for example "<locale><sep>5<sep>OakTile",
            // apart from the "<locale><sep>5" entry for the whole list.
            if (productListTileBackendName != null)
            {
                cacheKey += KeySeparator + productListTileBackendName;
            }

            // The cached value pairs the tiles with the questions so that both are stored and
            // expired together under one key.
            var resultTup = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductLists, cacheKey,
                                            delegate
                                            {
                                                List<ProductListTile> tilesList;
                                                List<ProductListQuestion> questionsList;

                                                LoadProductListUnfilteredUncached(productListID, productListTileBackendName,
                                                                                  out tilesList, out questionsList, pplusConn,
                                                                                  localDataProviderType,
                                                                                  schemaVersion, enableTranslator, translator,
                                                                                  currentBrandID, configuratorImagesRelativePath);

                                                return new Tuple<List<ProductListTile>, List<ProductListQuestion>>(tilesList, questionsList);
                                            });

            // The caller gets new lists built from the cached ones, so adding or removing items
            // does not change the cached tuple. The contained objects are still the cached
            // instances.
            tiles = new List<ProductListTile>(resultTup.Item1);
            questions = new List<ProductListQuestion>(resultTup.Item2);

        }

        /// <summary>
        /// Does the database work for LoadProductListUnfiltered. It loads the questions, then
        /// either all tiles or one tile by backend name, and then the tile answer mappings for the
        /// questions.
        /// </summary>
        private static void LoadProductListUnfilteredUncached(Int32 productListID, string productListTileBackendName,
                                                              out List<ProductListTile> tiles, out List<ProductListQuestion> questions,
                                                              OnDemandConnection pplusConn, DataProviderType? localDataProviderType,
                                                              DBSchemaVersions schemaVersion, bool enableTranslator, Translator translator,
                                                              Int32 currentBrandID, string configuratorImagesRelativePath)
        {
            if (schemaVersion < DBSchemaVersions.SchemaV9_5)
            {
                tiles = new List<ProductListTile>();
                questions = new List<ProductListQuestion>();

                return;
            }

            // Questions are loaded first because GetProductListTileAnswerMappings takes this
            // question list, for either all tiles or a single one.
            questions = GetProductListQuestions(pplusConn.Connection, localDataProviderType, productListID,
                                                enableTranslator, translator);

            if (productListTileBackendName == null)
            {
                tiles = GetProductListTiles(pplusConn.Connection, localDataProviderType, productListID,
                                            currentBrandID, configuratorImagesRelativePath,
                                            enableTranslator, translator, schemaVersion);

                // Passing null for the tile ID requests mappings for every tile in the list.
                GetProductListTileAnswerMappings(questions, productListID, null, pplusConn, localDataProviderType);
            }
            else
            {
                ProductListTile tile = GetProductListTile(pplusConn.Connection,
                                                          localDataProviderType,
                                                          productListID, productListTileBackendName,
                                                          currentBrandID, configuratorImagesRelativePath,
                                                          enableTranslator, translator, schemaVersion);
                // If no tile has that backend name, tiles is empty and no mappings are loaded, but
                // the questions are still returned.
                tiles = new List<ProductListTile>();
                if (tile != null)
                {
                    tiles.Add(tile);//single tile queries

                    // Mappings are limited to the one tile found, by its Id.
                    GetProductListTileAnswerMappings(questions, productListID, tile.Id, pplusConn, localDataProviderType);
                }
            }
        }

        /// <summary>
        /// Returns the IDs of tiles in a product list that have a keyword containing the given
        /// text, ignoring case. Keywords and the keyword-to-tile mapping each come from their own
        /// lookups, and the combined result is cached per text.
        /// </summary>
        internal static HashSet<int> GetProductListTilesMatchingKeywordText(int productListId, string textToMatch, OnDemandConnection conn,
                                                                    DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion,
            bool enableTranslator, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Keyword tables are only read from SchemaV10_8, and older schemas get an empty set.
            if (schemaVersion < DBSchemaVersions.SchemaV10_8)
            {
                return new HashSet<int>();
            }

            // Blank or whitespace-only text matches nothing and returns before any cache entry is
            // made.
            if (String.IsNullOrWhiteSpace(textToMatch))
            {
                return new HashSet<int>();
            }

            // The key joins a fixed prefix, the list ID, the locale part and the raw text. Because
            // the text is not normalised, "Oak" and "oak" get separate entries even though they
            // match the same tiles.
            string cacheKey = string.Join(KeySeparator,
                "TilesForText",
                productListId,
                GetLocaleCacheKey(enableTranslator, null),
                textToMatch);

            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductListKeywords,
            cacheKey,
            delegate
            {
                // Keywords come back as pairs of keyword ID (Item1) and keyword text (Item2). The
                // mapping goes from keyword ID to the IDs of tiles that carry it.
                var keywords = GetProductListKeywords(productListId, conn, localDataProviderType, schemaVersion, enableTranslator, cache, cacheSettings);
                var mapping = GetProductListTilesKeywordMapping(productListId, conn, localDataProviderType, schemaVersion, cache, cacheSettings);

                var result = new HashSet<int>();

                foreach (var item in keywords)
                {
                    List<int> tileIdForMatch;

                    // A substring match in the current culture, ignoring case. The text "oak"
                    // matches the keyword "Dark Oak". A matching keyword with no mapping entry
                    // adds nothing.
                    if (item.Item2.IndexOf(textToMatch, StringComparison.CurrentCultureIgnoreCase) >= 0 &&
                        mapping.TryGetValue(item.Item1, out tileIdForMatch))
                    {
                        // UnionWith removes duplicates, so a tile reached by several matching
                        // keywords appears once. If "Dark Oak" maps to tiles 3 and 4 and "Oak
                        // Veneer" maps to tile 4, the set is {3, 4}.
                        result.UnionWith(tileIdForMatch);
                    }
                }

                return result;
            });
        }

        #endregion ProductLists
    }
}
