/*
 * These methods read catalog and pricing data through connections passed in by the caller, and are
 * used by both the local and remote data access paths. Window sets are read once per locale
 * through a cache, then overlaid on each call with the client's alternate names. Template rows
 * fill a combo object's ID lists, and dimension answers are attached to dimensions already held in
 * a list. Pricing lookups return the newest matching price, or 999999 when nothing applies. Most
 * queries test the DBSchemaVersions value before they name newer columns or tables, and remote
 * queries add NOLOCK hints. The two rounding helpers are pure mappings from enum values.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.Linq;
using System.Text;
using TormeVex;
using WeltaRia;
using WeltaRia.Data;
using WeltaRia.Data.Cache;

namespace WeltaRia.Data
{
    /// <summary>
    /// Contains static method calls that need to be shared between both LocalDataAccess and RemoteDataAccess.
    /// </summary>
    internal static partial class DataAccessStatic
    {
        /// <summary>
        /// Works in two stages. First it gets the base ID and name rows, already translated, from a
        /// cache keyed per locale. Then, on every call, it applies the client's alternate names to
        /// fresh WindowSetInfo copies. Because it returns new objects, callers can change the
        /// result without touching the cached array. Rows keep the WindowSetID order set by the
        /// SQL, and an empty WindowSets table gives an empty ArrayList.
        /// </summary>
        public static ArrayList GetAllWindowsets(DBSchemaVersions schemaVersion, DataProviderType? providerType, OnDemandConnection connection, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, Guid clientID, bool enableTranslator, Translator translator)
        {
            // The key is the method name plus the locale key and holds no client ID. That is why
            // the cached rows carry only translated names, and the client-specific alternate names
            // are applied after the lookup.
            string cacheKey = string.Join(KeySeparator, "GetAllWindowsets", GetLocaleCacheKey(enableTranslator, translator));
            // The lambda's WindowSetInfo array is the value stored under this key with the
            // ProductTree time-to-live, and it is what baseSettingsRecords holds.
            var baseSettingsRecords = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
            () =>
            {

                StringBuilder sqlCommand = new StringBuilder();
                sqlCommand
                    .Append("select WindowSetID, Name from WindowSets")
                    .AppendWithNoLock(providerType)
                    .Append(" order by WindowSetID");

                List<WindowSetInfo> resultSet = new List<WindowSetInfo>();
                // The command comes from the on-demand wrapper's Connection property. The reader
                // and command are disposed before the array is handed back to the cache.
                using (IDbCommand cmd = connection.Connection.CreateCommand())
                {
                    cmd.CommandText = sqlCommand.ToString();

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            WindowSetInfo newItem = new WindowSetInfo();
                            // Columns are read by position, so the select list must stay in the
                            // order WindowSetID, Name.
                            newItem.WindowSetID = dr.GetInt32(0);
                            newItem.WindowSetName = dr.GetString(1);
                            //Translate values if translation is enabled
                            newItem.WindowSetName = Translate(newItem.WindowSetName, TranslationTables.WindowSets, newItem.WindowSetID.ToString(), "Name", enableTranslator, translator);
                            // At this point the name has already been passed through Translate, so
                            // the cached array holds locale-specific text. This matches the locale
                            // part of the cache key.
                            resultSet.Add(newItem);
                        }
                    }
                }

                // The result is copied to an array, so later changes to resultSet cannot reach the
                // cached value.
                return resultSet.ToArray();
            });

            ArrayList results = new ArrayList();
            // The alternate descriptions are fetched for this clientID on each call, outside the
            // lambda above, with the same cache and settings objects passed along.
            var altDescriptions = GetAltDescriptions(clientID, connection, schemaVersion, providerType, cache, cacheSettings);

            foreach (var setting in baseSettingsRecords)
            {
                WindowSetInfo newItem = new WindowSetInfo();
                newItem.WindowSetID = setting.WindowSetID;
                // This is a linear scan for each window set, and the first alternate entry with a
                // matching WindowSetID wins. For example, with 40 window sets and 5 alternates it
                // makes at most 200 comparisons.
                var altDesc = altDescriptions.FirstOrDefault(x => x.WindowSetID == newItem.WindowSetID);
                if (altDesc != null)
                {
                    // The alternate name replaces the translated base name as it stands. It is not
                    // passed through Translate here.
                    newItem.WindowSetName = altDesc.AlternateWSName;
                }
                else
                {
                    // Without an alternate entry, the translated name from the cached row is used.
                    newItem.WindowSetName = setting.WindowSetName;
                }
                results.Add(newItem);
            }


            return results;
        }

        #region Static Methods

        /// <summary>
        /// Builds one query over Templates whose WHERE joins several (Type, ID) pairs with OR,
        /// taken from the combo's fields. It then sorts each returned row's WID and WSID into the
        /// combo's lists. For example, SeriesID 12 and ProductType 0 give " WHERE (Type = series
        /// AND ID = 12) OR (Type = shape AND ID = shape)", followed by any clauses for
        /// configuration, base product type and sub-unit types. Values are turned into integers
        /// before they are placed in the text.
        /// </summary>
        internal static void FillWindowTemplateCombo(WindowTemplateCombo wtc, IDbConnection Connection, bool Remote, DBSchemaVersions SchemaVersion)
        {
            string sql = "SELECT * FROM Templates";

            // Remote mode adds the SQL Server NOLOCK table hint. Local queries leave it out.
            if (Remote)
            {
                sql += " WITH (NOLOCK)";
            }

            sql += " WHERE";

            // firstpass lets the first clause appear without a leading OR, and every later clause
            // gets one.
            bool firstpass = true;
            // Only a positive SeriesID adds the series clause. A zero or negative value leaves it
            // out.
            if (wtc.SeriesID > 0)
            {
                if (firstpass)
                    firstpass = false;
                else
                    sql += " OR";

                sql += " (Type = " + Convert.ToInt32(TemplateTypes.WindowSeries).ToString() + " AND ID = " + wtc.SeriesID.ToString() + ")";
            }
            if (wtc.ProductType != 0)
            {
                if (firstpass)
                    firstpass = false;
                else
                    sql += " OR";
                sql += " (Type = " + Convert.ToInt32(TemplateTypes.ProductTypes).ToString() + " AND ID = " + Convert.ToInt32(wtc.ProductType).ToString() + ")";
            }

            // The shape clause is added without any test, even when Shape is 0. So the WHERE
            // always has at least one condition and the SQL is always complete.
            if (firstpass)
                firstpass = false;
            else
                sql += " OR";
            sql += " (Type = " + Convert.ToInt32(TemplateTypes.ShapeIDs).ToString() + " AND ID = " + Convert.ToInt32(wtc.Shape).ToString() + ")";

            if (wtc.ProductConfiguration != (ProductConfigurations)0)
            {
                if (firstpass)
                    firstpass = false;
                else
                    sql += " OR";

                sql += " (Type = " + Convert.ToInt32(TemplateTypes.ProductConfigurationIDs).ToString() + " AND ID = " + Convert.ToInt32(wtc.ProductConfiguration).ToString() + ")";
            }

            if (wtc.BaseProductType != (ProductTypes)0)
            {
                if (firstpass)
                    firstpass = false;
                else
                    sql += " OR";
                sql += " (Type = " + Convert.ToInt32(TemplateTypes.BaseProductTypes).ToString() + " AND ID = " + Convert.ToInt32(wtc.BaseProductType).ToString() + ")";
            }

            if (wtc.SubUnitType != (SubUnitTypes)0)
            {
                if (firstpass)
                    firstpass = false;
                else
                    sql += " OR";
                sql += " (Type = " + Convert.ToInt32(TemplateTypes.SubUnitTypes).ToString() + " AND ID = " + Convert.ToInt32(wtc.SubUnitType).ToString() + ")";
            }

            // Each SplitList entry adds its own SubUnitTypes clause. If an entry equals
            // SubUnitType, the same clause appears twice, which matches the same rows.
            if (wtc.SplitList != null)
            {
                foreach (SubUnitTypes suType in wtc.SplitList)
                {
                    if (firstpass)
                        firstpass = false;
                    else
                        sql += " OR";
                    sql += " (Type = " + Convert.ToInt32(TemplateTypes.SubUnitTypes).ToString() + " AND ID = " + Convert.ToInt32(suType).ToString() + ")";
                }
            }

            using (IDbCommand cmd = Connection.CreateCommand())
            {
                cmd.CommandText = sql;
                cmd.CommandType = CommandType.Text;
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    // Loaded is set as soon as the reader opens, before any row is read. An empty
                    // result still marks the combo loaded, while a failure in ExecuteReader leaves
                    // it unset.
                    wtc.Loaded = true;
                    while (dr.Read())
                    {
                        // Only series rows supply the backend name. If several series rows come
                        // back, the last one read wins.
                        if (TemplateTypes.WindowSeries == (TemplateTypes)Convert.ToInt32(dr["Type"]))
                        {
                            wtc.SeriesBackendName = (string)dr["BackendName"];
                            // ProfileSeriesBackendName exists only from Schema79 on. The version
                            // test runs first, and && skips the column lookup on older schemas,
                            // where naming a missing column would throw.
                            if (SchemaVersion >= DBSchemaVersions.Schema79 &&
                               dr["ProfileSeriesBackendName"] != System.DBNull.Value)
                            {
                                wtc.ProfileSeriesBackendName = (string)dr["ProfileSeriesBackendName"];
                            }
							if (SchemaVersion >= DBSchemaVersions.Schema83 && dr["ImageLocation"] != System.DBNull.Value)
							{
								wtc.SeriesImagePath = (string)dr["ImageLocation"];
							}
                        }


                        // WID may be NULL or negative. Both are ignored, so only IDs of 0 or more
                        // reach the lists.
                        object o = dr["WID"];
                        if (o != System.DBNull.Value)
                        {
                            int id = Convert.ToInt32(o);
                            if (id >= 0)
                            {
                                // Rows that are not sub-unit rows add their window ID once to
                                // WindowIDs. For sub-unit rows, the row whose ID equals the
                                // combo's own SubUnitType gives SubUnitTypeWindowID, and rows from
                                // other split types go once into RemoveWindowIDs. For example,
                                // SubUnitType 3 with SplitList {3, 5} puts the type-3 row's WID in
                                // SubUnitTypeWindowID and the type-5 row's WID in RemoveWindowIDs.
                                if (TemplateTypes.SubUnitTypes != (TemplateTypes)Convert.ToInt32(dr["Type"]))
                                {
                                    if (!wtc.WindowIDs.Contains(id))
                                        wtc.WindowIDs.Add(id);
                                }
                                else
                                {
                                    if (Convert.ToInt32(dr["ID"]) == Convert.ToInt32(wtc.SubUnitType))
                                        wtc.SubUnitTypeWindowID = id;
                                    else if (!wtc.RemoveWindowIDs.Contains(id))
                                        wtc.RemoveWindowIDs.Add(id);
                                }
                            }
                        }

                        // WSID is taken only from rows that are not sub-unit rows, so split
                        // sub-unit templates never add window sets.
                        if (TemplateTypes.SubUnitTypes != (TemplateTypes)Convert.ToInt32(dr["Type"]))
                        {

                            o = dr["WSID"];
                            if (o != System.DBNull.Value)
                            {
                                int id = Convert.ToInt32(o);
                                if (id >= 0 && !wtc.WindowSetIDs.Contains(id))
                                    wtc.WindowSetIDs.Add(id);
                            }
                        }
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Returns the first row whose id matches, or null. Column 0 fills NomenclatureID,
        /// ProductId and, through it, WSID, and DisplayName also becomes WSDisplayName. This method
        /// runs its query without the Schema96 test used by GetTouchQuoteProducts.
        /// </summary>
        internal static AssessmentTQProduct GetTouchQuoteInfo(IDbConnection connection, int id)
        {
            using (IDbCommand cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT ID, BackendName, DisplayName, StepSetID, Enabled, Icon from TouchQuoteProducts where id = @id";

                IDbDataParameter p = cmd.CreateParameter();
                p.DbType = DbType.Int32;
                p.ParameterName = "@id";
                p.Value = id;
                cmd.Parameters.Add(p);

                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        // Enabled is stored as an integer, and any nonzero value becomes true.
                        // Columns are read by position, so the select list order must stay as
                        // written.
                        AssessmentTQProduct ai = new AssessmentTQProduct
                        {
                            NomenclatureID = dr.GetInt32(0),
                            NomenclatureBackendName = dr.GetString(1),
                            NomenclatureDisplayName = dr.GetString(2),
                            StepSetID = dr.GetInt32(3),
                            Enabled = Convert.ToBoolean(dr.GetInt32(4)),
                            ProductId = dr.GetInt32(0)
                        };
                        ai.WSID = ai.NomenclatureID;
                        ai.WSDisplayName = ai.NomenclatureDisplayName;

                        object o = dr[5];
                        // A NULL Icon becomes a null byte array. Any other value is cast directly
                        // to byte[].
                        ai.Icon = o == null || o == System.DBNull.Value ? null : (byte[])o;
                        return ai;
                    }
                }
            }

            // Reached only when no row matches the id.
            return null;
        }

        /// <summary>
        /// Collects the window set IDs linked to a product. The set is created only when the first
        /// row arrives, so the result is null, not an empty set, both for schemas before Schema97
        /// and when no rows match. Duplicate IDs collapse in the HashSet.
        /// </summary>
        internal static HashSet<int> GetTouchQuoteProductWindowsetFiltering(IDbConnection connection, DBSchemaVersions schemaVersion, int productID)
        {
            HashSet<int> windowsetIDList = null;

            if (schemaVersion >= DBSchemaVersions.Schema97)
            {

                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "SELECT WindowsetID from TouchQuoteProductsWindowsets where ProductID = @ProductID";

                    IDbDataParameter p = cmd.CreateParameter();
                    p.DbType = DbType.Int32;
                    p.ParameterName = "@ProductID";
                    p.Value = productID;
                    cmd.Parameters.Add(p);

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            if (windowsetIDList == null)
                            {
                                windowsetIDList = new HashSet<int>();
                            }

                            windowsetIDList.Add(dr.GetInt32(0));

                        }
                    }
                }
            }
            return windowsetIDList;
        }

        /// <summary>
        /// Reads only the first Mapping row. It returns string.Empty for schemas before Schema105,
        /// for an empty table and for a NULL Mapping, so callers cannot tell these cases apart.
        /// </summary>
        internal static string GetImportMapping(IDbConnection connection, DBSchemaVersions schemaVersion)
        {
            if (schemaVersion >= DBSchemaVersions.Schema105)
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "SELECT Mapping from ImportMapping";
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read() && !dr.IsDBNull(0))
                        {
                            return dr.GetString(0);
                        }
                    }
                }
            }
            return string.Empty;
        }

        //SQL statements with Parameters
        internal static int? GetTouchQuoteProductIdFromWSID(IDbConnection connection, int wsid, DBSchemaVersions schemaVersion)
        {
            // Before Schema96 the link table is not queried and the result is null. Otherwise
            // ORDER BY ProductID means that when several products share the window set, the lowest
            // ProductID is returned. It is also null when no row matches.
            if (schemaVersion >= DBSchemaVersions.Schema96)
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    //Use Parameters to prevent SQL injection bugs
                    cmd.CommandText = "SELECT ProductID from TouchQuoteProductsWindowsets where windowsetid = @windowsetid ORDER BY ProductID";

                    IDbDataParameter p = cmd.CreateParameter();
                    p.DbType = DbType.Int32;
                    p.ParameterName = "@windowsetid";
                    p.Value = wsid;
                    cmd.Parameters.Add(p);

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            return dr.GetInt32(0);
                        }
                    }
                }
            }
            return null;
        }


        /// <summary>
        /// Returns every product in SortOrder, each mapped the same way as in GetTouchQuoteInfo.
        /// Schemas before Schema96 get an empty list rather than null.
        /// </summary>
        internal static List<AssessmentTQProduct> GetTouchQuoteProducts(IDbConnection connection, DBSchemaVersions schemaVersion)
        {
            List<AssessmentTQProduct> results = new List<AssessmentTQProduct>();

            if (schemaVersion >= DBSchemaVersions.Schema96)
            {

                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "SELECT ID, BackendName, DisplayName, StepSetID, Enabled, Icon from TouchQuoteProducts ORDER BY SortOrder";

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            AssessmentTQProduct ai = new AssessmentTQProduct()
                            {
                                NomenclatureID = dr.GetInt32(0),
                                NomenclatureBackendName = dr.GetString(1),
                                NomenclatureDisplayName = dr.GetString(2),
                                StepSetID = dr.GetInt32(3),
                                Enabled = Convert.ToBoolean(dr.GetInt32(4)),
                                ProductId = dr.GetInt32(0)
                            };
                            ai.WSID = ai.NomenclatureID;
                            ai.WSDisplayName = ai.NomenclatureDisplayName;

                            object o = dr[5];
                            ai.Icon = o == null || o == System.DBNull.Value ? null : (byte[])o;

                            results.Add(ai);
                        }
                    }
                }

            }
            return results;
        }


        /// <summary>
        /// Maps a rounding code to comparison operators for width and height: "=" keeps that
        /// dimension exact and "&gt;" allows a larger one. For example, RoundHeight gives "=" for
        /// width and "&gt;" for height. Any code other than the four listed throws.
        /// </summary>
        internal static void GetRoundTypeOperators(PricingReturnCodes RoundType, out string WidthOperator, out string HeightOperator)
        {
            switch (RoundType)
            {
                case PricingReturnCodes.DontRound:
                    WidthOperator = "=";
                    HeightOperator = "=";
                    break;
                case PricingReturnCodes.RoundHeight:
                    WidthOperator = "=";
                    HeightOperator = ">";
                    break;
                case PricingReturnCodes.RoundWidth:
                    WidthOperator = ">";
                    HeightOperator = "=";
                    break;
                case PricingReturnCodes.RoundBoth:
                    WidthOperator = ">";
                    HeightOperator = ">";
                    break;
                default:
                    throw new Exception("Unsupported rounding type" + Environment.NewLine + RoundType.ToString());
            }
        }

        /// <summary>
        /// Always produces four codes starting with DontRound, followed by the three codes in the
        /// order set by the RoundFirst value. ByHeight is true for Height and HeightBothWidth. For
        /// example, HeightBothWidth gives [DontRound, RoundWidth, RoundBoth, RoundHeight] with
        /// ByHeight true, while Width gives [DontRound, RoundWidth, RoundHeight, RoundBoth] with
        /// ByHeight false. Unknown values throw.
        /// </summary>
        internal static void DetermineRoundingOrderOfPrecedence(RoundFirst RoundingLogic, out PricingReturnCodes[] OrderOfPrecedence, out bool ByHeight)
        {
            PricingReturnCodes First, Second, Third;
            switch (RoundingLogic)
            {
                case RoundFirst.Height:
                    ByHeight = true;
                    First = PricingReturnCodes.RoundHeight;
                    Second = PricingReturnCodes.RoundWidth;
                    Third = PricingReturnCodes.RoundBoth;
                    break;
                case RoundFirst.Width:
                    ByHeight = false;
                    First = PricingReturnCodes.RoundWidth;
                    Second = PricingReturnCodes.RoundHeight;
                    Third = PricingReturnCodes.RoundBoth;
                    break;
                case RoundFirst.HeightBothWidth:
                    ByHeight = true;
                    First = PricingReturnCodes.RoundWidth;
                    Second = PricingReturnCodes.RoundBoth;
                    Third = PricingReturnCodes.RoundHeight;
                    break;
                case RoundFirst.WidthBothHeight:
                    ByHeight = false;
                    First = PricingReturnCodes.RoundHeight;
                    Second = PricingReturnCodes.RoundBoth;
                    Third = PricingReturnCodes.RoundWidth;
                    break;
                default:
                    throw new Exception("unhandled RoundFirst enum " + RoundingLogic.ToString());
            }

            // DontRound comes first, so an exact match is always tried before any rounded one.
            OrderOfPrecedence = new PricingReturnCodes[] { PricingReturnCodes.DontRound, First, Second, Third };
        }

        /// <summary>
        /// Loads, in one query, the answers for all dimensions of one window set, window or window
        /// group, and adds them to matching Dimension objects already in dl. DimType picks the
        /// table set. Dimensions uses the window set tables, the two Window_Dimensions values use
        /// the window tables, and any other value uses the window group tables, which have no hover
        /// text table. Rows for dimensions not found in dl are skipped.
        /// </summary>
        internal static void LoadDimensionAnswers(int ObjectID, DimensionList dl, TranslationTables DimType, bool Remote, IDbConnection Connection, DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator)
        {
            string AnswerTable;
            string ObjectRelationshipTable;
            string WhereColumn;
            string AnswerHoverTextTable;
            if (DimType == TranslationTables.Dimensions)
            {
                AnswerTable = "DimensionAnswers";
                ObjectRelationshipTable = "DimensionsToDimensionAnswers";
                WhereColumn = "WindowSetID";
                AnswerHoverTextTable = "DimensionAnswersHoverData";
            }
            else if (DimType == TranslationTables.Window_Dimensions || DimType == TranslationTables.Window_Dimensions_Actual)
            {
                AnswerTable = "WindowDimensionAnswers";
                ObjectRelationshipTable = "WindowDimensionsToDimensionAnswers";
                WhereColumn = "WindowID";
                AnswerHoverTextTable = "WindowDimensionAnswersHoverData";
            }
            else
            {
                AnswerTable = "WindowGroupDimensionAnswers";
                ObjectRelationshipTable = "WindowGroupDimensionsToDimensionAnswers";
                WhereColumn = "WindowGroupID";
                AnswerHoverTextTable = null;
            }

            // The reader below walks columns with a running index c. So every conditional column
            // added here must be matched by the same condition, in the same order, when reading.
            // For example, a remote Schema6 database returns DimensionID, AnswerID, DisplayName,
            // FloatValue, AnswerOrder, Visible, BackendName at indexes 0 to 6.
            string sql = "SELECT L.DimensionID,A.AnswerID,A.DisplayName,A.FloatValue";
            // Local databases always have AnswerOrder, while remote ones only have it from Schema6
            // on. The ORDER BY names A.AnswerOrder only under the same check.
            if (SchemaVersion >= DBSchemaVersions.Schema6 || !Remote)
                sql += ",A.AnswerOrder";
            sql += ",A.Visible,A.BackendName";
            if (SchemaVersion >= DBSchemaVersions.Schema10)
                sql += ",A.HelpImage,A.HelpDescription";

            if (SchemaVersion >= DBSchemaVersions.Schema66)
                sql += ",A.InfoLinkURL,A.InfoLinkIconURL,A.InfoLinkToolTipMessage";

            // The hover text column always comes last, and only when the table exists in this
            // schema and DimType has a hover table.
            if (AnswerHoverTextTable != null && HasAnswerHoverText(SchemaVersion))
                sql += ",AHD.Text";

            sql += " FROM (" + AnswerTable + " AS A";
            if (Remote)
            {
                sql += " WITH (NOLOCK)";
            }
            sql += " INNER JOIN " + ObjectRelationshipTable + " AS L";
            if (Remote)
            {
                sql += " WITH (NOLOCK)";
            }
            sql += " ON A.AnswerID = L.AnswerID)";

            // A LEFT OUTER JOIN keeps answers that have no hover row. Their Text comes back as
            // NULL.
            if (AnswerHoverTextTable != null && HasAnswerHoverText(SchemaVersion))
            {
                sql += " LEFT OUTER JOIN " + AnswerHoverTextTable + " AS AHD";
                if (Remote)
                {
                    sql += " WITH (NOLOCK)";
                }
                sql += " ON AHD.AnswerID = A.AnswerID";
            }
            // Sorting by DimensionID keeps each dimension's rows together. That lets the loop keep
            // curDim and look in dl again only when the ID changes. Within a dimension, answers
            // follow AnswerOrder where that column exists.
            sql += " WHERE L." + WhereColumn + " = @ObjectID ORDER BY L.DimensionID";
            if (SchemaVersion >= DBSchemaVersions.Schema6 || !Remote)
                sql += ",A.AnswerOrder";

            using (IDbCommand cmd = Connection.CreateCommand())
            {
                cmd.CommandText = sql;
                //Use Parameters to prevent SQL injection bugs
                IDbDataParameter objectIdParameter = cmd.CreateParameter();
                objectIdParameter.ParameterName = "@ObjectID";
                objectIdParameter.DbType = DbType.Int32;
                objectIdParameter.Value = ObjectID;
                cmd.Parameters.Add(objectIdParameter);

                //CommandType is not set, SQL CE reports "Command type 'Text' is not supported by the .Net Compact Framework."
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    Dimension curDim = null;

                    while (dr.Read())
                    {
                        int c = 0;
                        // c restarts at 0 for each row. DimensionID is read as text and parsed, so
                        // it must hold a Guid string.
                        Guid DimensionGuid = new Guid(dr[c++].ToString());


                        // When the ID is new, or the last lookup gave no Dimension, dl is searched
                        // again. Rows whose lookup yields no Dimension add nothing.
                        if (curDim == null || curDim.DimensionID != DimensionGuid)
                        {
                            curDim = dl[DimensionGuid] as Dimension;
                        }
                        if (curDim != null)
                        {
                            Answer a = new Answer();
                            a.ID = new Guid(dr[c++].ToString());

                            string tempDesc = dr[c++].ToString();
                            // The value goes through double before being narrowed to float. Later
                            // exact comparisons with curDim.Value use this float.
                            double tempFloatValue = Convert.ToDouble(dr[c++]);
                            a.FloatValue = (float)tempFloatValue;

                            //Translate displayname (never translate backendname)
                            a.DisplayName = Translate(tempDesc, DimType, a.ID.ToString(), "DisplayName", EnableTranslator, Translator);
                            // This uses the same condition as the SELECT and ORDER BY. If they
                            // differ, every later column index shifts by one.
                            if (SchemaVersion >= DBSchemaVersions.Schema6 || !Remote)
                                a.Order = Convert.ToInt32(dr[c++]);
                            // Visible is stored as an integer, and any nonzero value is true. It
                            // sets both the current and the default visibility.
                            bool v = Convert.ToBoolean(Convert.ToInt32(dr[c++]));
                            a.Visible = v;
                            a.DefaultVisible = v;

                            // A NULL BackendName falls back to the untranslated display text read
                            // earlier.
                            object o = dr[c++];
                            if (o != System.DBNull.Value)
                                a.BackendName = (string)o;
                            else
                                a.BackendName = tempDesc;

                            // HelpImage is stored as read, while HelpDescription is translated.
                            // NULLs leave both properties unassigned.
                            if (SchemaVersion >= DBSchemaVersions.Schema10)
                            {
                                o = dr[c++];
                                if (o != System.DBNull.Value)
                                    a.HelpImage = (string)o;
                                o = dr[c++];
                                if (o != System.DBNull.Value)
                                {
                                    //Translate HelpDescription
                                    a.HelpDescription = Translate(o.ToString(), DimType, a.ID.ToString(), "HelpDescription", EnableTranslator, Translator);
                                }
                            }

                            // The three info link fields from Schema66 are each translated on
                            // their own column name, and NULLs are skipped.
                            if (SchemaVersion >= DBSchemaVersions.Schema66)
                            {
                                o = dr[c++];
                                if (o != System.DBNull.Value)
                                    a.InfoLinkURL = Translate(o.ToString(), DimType, a.ID.ToString(), "InfoLinkURL", EnableTranslator, Translator);
                                o = dr[c++];
                                if (o != System.DBNull.Value)
                                    a.InfoLinkIconURL = Translate(o.ToString(), DimType, a.ID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);
                                o = dr[c++];
                                if (o != System.DBNull.Value)
                                    a.InfoLinkToolTipMessage = Translate(o.ToString(), DimType, a.ID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                            }

                            // A NULL hover Text becomes string.Empty through DBNull's ToString
                            // before translation. Only the Dimensions type searches the set-level
                            // hover table, and the window types search the window one.
                            if ((AnswerHoverTextTable != null) && HasAnswerHoverText(SchemaVersion))
                            {
                                o = dr[c++];
                                TranslationTables tableToSearch = DimType == TranslationTables.Dimensions ? TranslationTables.DimensionAnswersHoverData : TranslationTables.WindowDimensionAnswersHoverData;
                                a.HoverText = Translate(o.ToString(), tableToSearch, a.ID.ToString(), "Text", EnableTranslator, Translator);
                            }

                            curDim.Answers.Add(a);
                            // For the Actual type, each answer whose FloatValue exactly equals the
                            // dimension's Value is made current. If several answers share that
                            // value, the later row's call comes last.
                            if (DimType == TranslationTables.Window_Dimensions_Actual)
                            {
                                if (a.FloatValue == curDim.Value)
                                    curDim.SetCurrentAnswerAndAnsweredBy(a, AnsweredBy.Default);
                            }
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Whether the database has the Answer Hover text tables
        /// </summary>
        internal static bool HasAnswerHoverText(DBSchemaVersions schemaVersion)
        {
            // Schema85 and Schema87 onward qualify, while Schema86 and older schemas do not.
            return schemaVersion >= DBSchemaVersions.Schema87 || schemaVersion == DBSchemaVersions.Schema85; // Has a sql view that resolves to the correct values
        }

        /// <summary>
        /// Returns the price of the newest row for a price code and numeric group that applies to
        /// the book, business segment and date. When PriceGroup does not parse as an integer after
        /// trimming, no query runs and 999999 is returned. For example, " 12 " becomes group 12,
        /// while "A12" gives 999999. A null PriceGroup throws from Trim.
        /// </summary>
        internal static float LookupPricingNonDim(IDbConnection Connection, bool RemoteMode, DataProviderType? ProviderType, DBSchemaVersions SchemaVersion, string PriceCode, string PriceGroup, int priceBook, string bizSegment, DateTime EffectiveDate)
        {
            float retval = 999999;

            int prodGroup;
            if (int.TryParse(PriceGroup.Trim(), out prodGroup))
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    string sql = "SELECT ";
                    // Remote mode, or a SQL Server provider, limits the result with TOP 1. SQLite
                    // gets LIMIT 1 further down. Because || stops early, ProviderType.Value is
                    // read only in local mode.
                    if (RemoteMode || ProviderType.Value == DataProviderType.SqlServer)
                        sql += "TOP 1 ";
                    sql += "price FROM nondimpricing ";
                    if (RemoteMode)
                    {
                        sql += "WITH (NOLOCK) ";
                    }
                    // From Schema27 the product group is joined, so its quote start and stop dates
                    // can filter and order the rows.
                    if (SchemaVersion >= DBSchemaVersions.Schema27)
                    {
                        sql += "LEFT OUTER JOIN productgroups pg ";
                        if (RemoteMode)
                        {
                            sql += "WITH (NOLOCK) ";
                        }
                        sql += "ON pg.id = nondimpricing.ProdGroupID ";
                    }
                    sql += "WHERE pricecode = @PriceCode AND groupid = @GroupID ";

                    //Paramterize Code
                    IDbDataParameter parameter;
                    parameter = cmd.CreateParameter();
                    parameter.ParameterName = "@PriceCode";
                    // Remote databases before Schema102 get an ANSI price code parameter, and all
                    // others get a Unicode one, both sized 50.
                    if (RemoteMode && SchemaVersion < DBSchemaVersions.Schema102)
                        parameter.DbType = DbType.AnsiString;
                    else
                        parameter.DbType = DbType.String;
                    parameter.Size = 50;
                    parameter.Value = string.IsNullOrEmpty(PriceCode) ? string.Empty : PriceCode;
                    cmd.Parameters.Add(parameter);

                    parameter = cmd.CreateParameter();
                    parameter.ParameterName = "@GroupID";
                    parameter.DbType = DbType.Int32;
                    parameter.Value = prodGroup;
                    cmd.Parameters.Add(parameter);


                    // Rows with a NULL or 0 PriceBook apply to every book, alongside rows for the
                    // requested book.
                    if (SchemaVersion >= DBSchemaVersions.Schema8)
                    {
                        sql += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = @PriceBook) ";

                        //Paramterize Code
                        parameter = cmd.CreateParameter();
                        parameter.ParameterName = "@PriceBook";
                        parameter.DbType = DbType.Int32;
                        parameter.Value = priceBook;
                        cmd.Parameters.Add(parameter);
                    }

                    if (SchemaVersion >= DBSchemaVersions.Schema27)
                    {
                        // Business segment matches the given value or any blank one. Dates must
                        // bracket EffectiveDate. Sorting by quote start and then effective date,
                        // both descending, puts the most recently started applicable row first,
                        // and that is the row returned.
                        sql += " AND (BizSegment = @BizSegment OR BizSegment = '' or BizSegment IS NULL) AND (EffectiveDate <= @EffectiveDate OR EffectiveDate IS NULL) AND (pg.StartQuoteDate <= @EffectiveDate OR pg.StartQuoteDate IS NULL) AND (pg.StopQuoteDate >= @EffectiveDate OR pg.StopQuoteDate IS NULL) ORDER BY pg.StartQuoteDate DESC, EffectiveDate DESC";

                        //Paramterize Code
                        parameter = cmd.CreateParameter();
                        parameter.ParameterName = "@BizSegment";
                        parameter.DbType = DbType.AnsiString;
                        parameter.Size = 254;
                        parameter.Value = string.IsNullOrEmpty(bizSegment) ? string.Empty : bizSegment;
                        cmd.Parameters.Add(parameter);
                    }
                    else if (SchemaVersion >= DBSchemaVersions.Schema2)
                    {
                        // Schemas 2 to 26 filter and order by EffectiveDate only. Before Schema2
                        // there is no date filter or ordering.
                        sql += " AND (EffectiveDate <= @EffectiveDate OR EffectiveDate IS NULL) ORDER BY EffectiveDate DESC";
                    }

                    // The && stops early, so ProviderType.Value is read only for local
                    // connections. For other local providers no row limit is added, and
                    // ExecuteScalar takes the first row.
                    if (!RemoteMode && ProviderType.Value == DataProviderType.SQLiteServer)
                        sql += " LIMIT 1";

                    // The full DateTime, time of day included, is passed here, whereas
                    // LookupPricingAttr passes only the date part. The parameter is added only
                    // when the SQL names it.
                    if (SchemaVersion >= DBSchemaVersions.Schema2)
                    {
                        parameter = cmd.CreateParameter();
                        parameter.ParameterName = "@EffectiveDate";
                        parameter.DbType = DbType.DateTime;
                        parameter.Value = EffectiveDate;
                        cmd.Parameters.Add(parameter);
                    }

                    cmd.CommandText = sql;

                    // ExecuteScalar returns the first column of the first row, or null when no row
                    // matched. In that case the 999999 default stays.
                    object o = cmd.ExecuteScalar();
                    if (o != null)
                    {
                        retval = (float)Convert.ToDouble(o);
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Looks up a price keyed also by two attributes, using either the normalized AttrPricingN
        /// table or the legacy AttrPricing table, depending on the group's table format. The
        /// normalized form filters only on group, code and attributes with Unicode parameters. The
        /// legacy form adds price book, business segment and date filters with ANSI parameters.
        /// There is no TOP or LIMIT, so ExecuteScalar takes the first row in the ORDER BY order.
        /// Unparsable groups and no match both give 999999.
        /// </summary>
        internal static float LookupPricingAttr(IDbConnection connection, bool remoteMode, DataProviderType? providerType, DBSchemaVersions schemaVersion, string priceCode, string priceGroup, string attr1, string attr2, int priceBook, string bizSegment, DateTime effectiveDate, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            float retval = 999999;

            int prodGroup;
            if (int.TryParse(priceGroup.Trim(), out prodGroup))
            {
                // The table format is resolved for this product group, with the cache and
                // time-to-live settings passed along, before the command is built.
                bool NWAttrPricing = (GetAttributeTableFormat(connection, AttributesTableType.AttrPricing, prodGroup, schemaVersion, cache, cacheSettings) ==
                    AttributesTableFormat.Normalized);
                using (IDbCommand cmd = connection.CreateCommand())
                {

                    string attrPricingTable = "AttrPricing";
                    if (NWAttrPricing)
                        attrPricingTable += "N";
                    string sql = String.Format("SELECT price FROM {0} ", attrPricingTable);
                    if (remoteMode)
                    {
                        sql += "WITH (NOLOCK) ";
                    }
                    // The product group join is needed only by the legacy date filters, so the
                    // normalized table never joins it.
                    if (!NWAttrPricing)
                    {
                        if (schemaVersion >= DBSchemaVersions.Schema27)
                        {
                            sql += "LEFT OUTER JOIN productgroups pg ";
                            if (remoteMode)
                            {
                                sql += "WITH (NOLOCK) ";
                            }
                            sql += " ON pg.id = attrpricing.ProdGroupID ";
                        }
                    }
                    // Both table formats share this WHERE clause. Null code or attribute values
                    // are sent as empty strings below, so they match only empty columns.
                    sql += "WHERE groupid = @GroupID AND pricecode = @PriceCode AND attr1 = @Attr1 AND attr2 = @Attr2 ";

                    //Paramterize Code
                    ZALDETIA.LocalDataAccess.DBFactory.AddParameterInt32(cmd, "@GroupID", prodGroup);

                    // Normalized parameters are Unicode, sized 254. The legacy price code is ANSI,
                    // sized 50, matching the non-dimensional lookup.
                    if (NWAttrPricing)
                    {
                        ZALDETIA.LocalDataAccess.DBFactory.AddParameterUnicodeString(cmd, "@PriceCode", priceCode ?? string.Empty, 254, false);
                        ZALDETIA.LocalDataAccess.DBFactory.AddParameterUnicodeString(cmd, "@Attr1", attr1 ?? string.Empty, 254, false);
                        ZALDETIA.LocalDataAccess.DBFactory.AddParameterUnicodeString(cmd, "@Attr2", attr2 ?? string.Empty, 254, false);
                    }
                    else
                    {
                        ZALDETIA.LocalDataAccess.DBFactory.AddParameterAnsiString(cmd, "@PriceCode", priceCode ?? string.Empty, 50, false);
                        ZALDETIA.LocalDataAccess.DBFactory.AddParameterAnsiString(cmd, "@Attr1", attr1 ?? string.Empty, 254, false);
                        ZALDETIA.LocalDataAccess.DBFactory.AddParameterAnsiString(cmd, "@Attr2", attr2 ?? string.Empty, 254, false);

                        // This follows the same price book rule as LookupPricingNonDim: NULL or 0
                        // rows apply to every book.
                        if (schemaVersion >= DBSchemaVersions.Schema8)
                        {
                            sql += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = @PriceBook) ";
                            ZALDETIA.LocalDataAccess.DBFactory.AddParameterInt32(cmd, "@PriceBook", priceBook);
                        }
                        if (schemaVersion >= DBSchemaVersions.Schema27)
                        {
                            sql += " AND (BizSegment = @BizSegment OR BizSegment = '' or BizSegment IS NULL) AND (EffectiveDate <= @EffectiveDate OR EffectiveDate is null) AND (pg.StartQuoteDate <= @EffectiveDate OR pg.StartQuoteDate IS NULL) AND (pg.StopQuoteDate >= @EffectiveDate OR pg.StopQuoteDate IS NULL) ORDER BY pg.StartQuoteDate DESC, EffectiveDate DESC";

                            //Paramterize Code
                            ZALDETIA.LocalDataAccess.DBFactory.AddParameterAnsiString(cmd, "@BizSegment", bizSegment ?? string.Empty, 254, false);
                        }
                        else if (schemaVersion >= DBSchemaVersions.Schema2)
                        {
                            sql += " AND (EffectiveDate <= @EffectiveDate OR EffectiveDate is null) ORDER BY EffectiveDate DESC";
                        }

                        if (schemaVersion >= DBSchemaVersions.Schema2)
                        {
                            // Only the date part is sent, so rows effective later on the same day
                            // still qualify.
                            ZALDETIA.LocalDataAccess.DBFactory.AddParameterDate(cmd, "@EffectiveDate", effectiveDate.Date);
                        }
                    }

                    cmd.CommandText = sql;
                    cmd.CommandType = CommandType.Text;

                    // A null result, meaning no matching row, keeps the 999999 default. Otherwise
                    // the first row's price is narrowed to float.
                    object o = cmd.ExecuteScalar();
                    if (o != null)
                    {
                        retval = (float)Convert.ToDouble(o);
                    }
                }
            }
            return retval;
        }
    }
}
