/*
 * Reads product-configuration reference data from SQL Server: the latest version number,
 * limitation values, drawing offsets, window and windowset call-size answers, extra-dimension
 * call-size answers, and wrapping question groups with their answers. Each reader compares
 * m_eCurrentSchemaVersion with a feature version: below it, some readers return a new empty list
 * without touching the database; at or above PKVendorSupport they call a stored procedure,
 * otherwise they build inline SQL against the tables. The list getters take the shared m_sLocker,
 * look in a per-kind cache under a key built from their arguments, and query and store only on a
 * miss. GetWrappingQuestions is not cached; it streams group and question rows and calls
 * LoadWrapAnswers once per question, each on its own connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using WeltaRia;
using ZALDETIA.User;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Returns the version number held by the database, falling back to 1 when the query yields
        /// no value; runs under m_sLocker like the cached getters.
        /// </summary>
        public int GetLatestPKVersionNumber()
        {
            lock (m_sLocker)
            {
                // Default kept when ExecuteScalar returns null, which happens when the query
                // produces no rows.
                int latestVersion = 1;
                using (SqlConnection dbConnection = GetSQLConnection())
                {
                    SqlCommand command;
                    // Databases at PKVendorSupport or later expose the value through a stored
                    // procedure; older ones are read straight from the version table.
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.PKVendorSupport)
                    {
                        command = new SqlCommand("GetLatestPKVersionNumber", dbConnection);
                        command.CommandType = CommandType.StoredProcedure;
                    }
                    else
                    {
                        command = new SqlCommand("select currentversion from version with (NOLOCK) ", dbConnection);
                        command.CommandType = CommandType.Text;
                    }

                    // ExecuteScalar returns only the first column of the first row, so with
                    // several version rows only the first one the server returns counts.
                    object oLatestVersion = command.ExecuteScalar();
                    if (oLatestVersion != null)
                    {
                        // Convert.ToInt32 accepts any numeric column type, so a bigint or decimal
                        // currentversion is narrowed to int here.
                        latestVersion = Convert.ToInt32(oLatestVersion);
                    }
                }

                return latestVersion;
            }
        }

        /// <summary>
        /// Works out whether the caller counts as an internal user and delegates to the
        /// six-argument overload, so both overloads share one cache.
        /// </summary>
        public LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            // Internal only when a user is loaded, the database is not a PK vendor database and
            // that user has Manufacturer set; a null oUser makes the result false without reading
            // Manufacturer.
            var bInternalUser = oUser != null && IsPKVendorDatabase == false && oUser.Manufacturer;
            return GetLimitationValues(SeriesID, PType, Shape, BasePType, PConf, bInternalUser);
        }

        /// <summary>
        /// Returns the limitation values that apply to one series, product type, shape, base
        /// product type and configuration for the given user kind, reading the database only on a
        /// cache miss.
        /// </summary>
        public LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf, bool InternalUser)
        {
            // Before ExternalLimitationValues the schema has no such data; a fresh empty list is
            // returned and nothing is cached or locked.
            if (m_eCurrentSchemaVersion < DBSchemaVersions.ExternalLimitationValues)
            {
                return new LimitationValueList();
            }
            else
            {
                // The lock covers lookup, query and store together, so two threads asking for the
                // same key cannot both query and both add.
                lock (m_sLocker)
                {
                    // The key joins every filter with "|" and ends with the user flag, so internal
                    // and external users get separate entries; for example SeriesID 12, PType 3,
                    // Shape 1, BasePType 0, PConf 2 and InternalUser true give "12|3|1|0|2|True".
                    string sKey = SeriesID.ToString() + "|" + ((int)PType).ToString()
                        + "|" + ((int)Shape).ToString() + "|" + Convert.ToInt32(BasePType).ToString()
                        + "|" + Convert.ToInt32(PConf).ToString() + "|" + InternalUser.ToString();
                    LimitationValueList LimitationValues = m_LimValCache.GetData(sKey);
                    if (LimitationValues == null)
                    {
                        LimitationValues = new LimitationValueList();

                        String strSeriesID = SeriesID.ToString();
                        String strPType = ((int)PType).ToString();
                        String strShape = ((int)Shape).ToString();
                        String strPConf = ((int)PConf).ToString();
                        String strBasePType = ((int)BasePType).ToString();

                        // Zero is passed alongside each real ID so rows stored with 0 in a filter
                        // column match any value of that filter, as the inline SQL shows with its
                        // "ID = x OR ID = 0" pairs.
                        String strNoSeriesID = 0.ToString();
                        String strNoType = 0.ToString();
                        String strNoShape = 0.ToString();
                        String strNoPConf = 0.ToString();

                        using (SqlConnection dbConnection = GetSQLConnection())
                        {
                            SqlCommand command;
                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.PKVendorSupport)
                            {
                                command = new SqlCommand("GetLimitationValues", dbConnection);
                                command.CommandType = CommandType.StoredProcedure;
                                // All filter values go to the procedure as strings built above;
                                // @NoType is reused for the base product type wildcard and is also
                                // sent as @NoPType.
                                command.Parameters.AddWithValue("@SeriesID", strSeriesID);
                                command.Parameters.AddWithValue("@ProductTypeID", strPType);
                                command.Parameters.AddWithValue("@ShapeID", strShape);
                                command.Parameters.AddWithValue("@PConfID", strPConf);
                                command.Parameters.AddWithValue("@BaseProductTypeID", strBasePType);
                                command.Parameters.AddWithValue("@NoSeriesID", strNoSeriesID);
                                command.Parameters.AddWithValue("@NoType", strNoType);
                                command.Parameters.AddWithValue("@NoShape", strNoShape);
                                command.Parameters.AddWithValue("@NoPConfID", strNoPConf);
                                command.Parameters.AddWithValue("@NoPType", strNoType);
                                // The user flag travels as "1" or "0" and selects rows by
                                // Limitations.UserType.
                                command.Parameters.AddWithValue("@UserType", InternalUser ? "1" : "0");
                            }
                            else
                            {
                                // Inline form of the same filter: each dimension accepts the
                                // requested ID or 0, and the join to Limitations supplies
                                // BackendName and LimitationType, which the reader below needs.
                                String sqlQuery =
                                    "SELECT lv.*, lim.BackendName, lim.LimitationType FROM LimitationValues as lv with (NOLOCK)"
                                    + " INNER JOIN Limitations as lim with (NOLOCK) on lv.LimitationID = lim.ID WHERE ";

                                // For SeriesID 12 this appends " (SeriesID = 12 OR SeriesID = 0)";
                                // the values are integers formatted by ToString, so only digits
                                // and a possible minus sign enter the text.
                                sqlQuery += " (SeriesID = " + strSeriesID + " OR SeriesID = " + strNoSeriesID + ")";
                                sqlQuery += " AND (ProductTypeID = " + strPType + " OR ProductTypeID = " + strNoType + ")";
                                sqlQuery += " AND (ShapeID = " + strShape + " OR ShapeID = " + strNoShape + ")";
                                sqlQuery += " AND (ProductConfigurationID = " + strPConf + " OR ProductConfigurationID = " + strNoPConf + ")";
                                sqlQuery += " AND (BaseProductTypeID = " + strBasePType + " OR BaseProductTypeID = " + strNoType + ")";
                                sqlQuery += " AND lim.UserType = " + (InternalUser ? "1" : "0");
                                command = new SqlCommand(sqlQuery, dbConnection);
                                command.CommandType = CommandType.Text;
                            }
                            SqlDataReader dbReader = command.ExecuteReader();
                            while (dbReader.Read())
                            {
                                // ID and LimitationID are unboxed with (int), so those columns
                                // must come back as int; BackendName comes from the Limitations
                                // join.
                                LimitationValue oLV = new LimitationValue((int)dbReader["ID"], (int)dbReader["LimitationID"], (string)dbReader["BackendName"]);
                                oLV.SeriesID = Convert.ToInt32(dbReader["SeriesID"]);
                                // The integer columns are cast to the enum types without a range
                                // check, so a stored value that no enum member defines is kept as
                                // that raw number.
                                oLV.Shape = (WindowTypes)Convert.ToInt32(dbReader["ShapeID"]);
                                oLV.ProductType = (ProductTypes)Convert.ToInt32(dbReader["ProductTypeID"]);
                                oLV.BaseProductType = (ProductTypes)Convert.ToInt32(dbReader["BaseProductTypeID"]);
                                oLV.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(dbReader["ProductConfigurationID"]);
                                // Convert.ToString turns a DBNull value into an empty string
                                // rather than null.
                                oLV.Value = Convert.ToString(dbReader["LimitationValue"]);
                                oLV.LimitationType = (LimitationTypes)Convert.ToInt32(dbReader["LimitationType"]);
                                LimitationValues.Add(oLV);
                            }
                            dbReader.Close();
                        }

                        // The list is stored even when the query returned no rows, under the same
                        // key used for the lookup.
                        m_LimValCache.AddData(LimitationValues, sKey);
                    }

                    return LimitationValues;
                }
            }
        }

        /// <summary>
        /// Returns the width/height answer pairs for the window identified by ShortDescription,
        /// cached per description.
        /// </summary>
        public CallWidthToCallHeightList GetWindowCallSizeAnswers(string ShortDescription)
        {
            // Schemas before WindowCallSizeSupport get a new empty list that is not cached.
            if (m_eCurrentSchemaVersion < DBSchemaVersions.WindowCallSizeSupport)
            {
                return new CallWidthToCallHeightList();
            }
            else
            {
                lock (m_sLocker)
                {
                    CallWidthToCallHeightList CallWidthHeights = m_CallSizeCache.GetData(ShortDescription);
                    if (CallWidthHeights == null)
                    {
                        CallWidthHeights = new CallWidthToCallHeightList();
                        using (SqlConnection dbConnection = GetSQLConnection())
                        {
                            // Decided once per query; when true the reader also expects a
                            // MeetsEgress column, on both the stored-procedure and the inline-SQL
                            // path.
                            bool bMeetsEgressAnswers = m_eCurrentSchemaVersion >= DBSchemaVersions.WindowMeetsEgressAnswers;
                            using (SqlCommand command = new SqlCommand())
                            {
                                command.Connection = dbConnection;
                                if (m_eCurrentSchemaVersion >= DBSchemaVersions.PKVendorSupport)
                                {
                                    command.CommandText = "GetWindowCallSizeAnswers";
                                    command.CommandType = CommandType.StoredProcedure;
                                    command.Parameters.AddWithValue("@ShortDescription", ShortDescription);
                                }
                                else
                                {
                                    var queryBuilder =
                                        "SELECT CallHeightAnswerID, CallWidthAnswerID"
                                        + (bMeetsEgressAnswers ? ", MeetsEgress" : string.Empty)
                                        + " FROM WindowCallSizeAnswers";
                                    queryBuilder += " WHERE ShortDescription = @ShortDescription";
                                    // A null description is sent as an empty string on this path,
                                    // whereas the stored-procedure path above passes it through as
                                    // given.
                                    command.Parameters.AddWithValue("@ShortDescription", (object)ShortDescription ?? string.Empty);
                                    command.CommandText = queryBuilder;
                                    command.CommandType = CommandType.Text;
                                }
                                // CloseConnection closes dbConnection as soon as the reader is
                                // disposed; the outer using then disposes the already-closed
                                // connection.
                                using (SqlDataReader dbReader = command.ExecuteReader(CommandBehavior.CloseConnection))
                                {
                                    while (dbReader.Read())
                                    {
                                        CallWidthToCallHeight oCWCH = new CallWidthToCallHeight();
                                        // Each ID is assigned only when not DBNull, so a pair can
                                        // carry just one side and the other keeps the
                                        // CallWidthToCallHeight default.
                                        if (dbReader["CallHeightAnswerID"] != DBNull.Value)
                                            oCWCH.HeightAnswerID = (Guid)dbReader["CallHeightAnswerID"];
                                        if (dbReader["CallWidthAnswerID"] != DBNull.Value)
                                            oCWCH.WidthAnswerID = (Guid)dbReader["CallWidthAnswerID"];
                                        // The version check comes first, so on older schemas the
                                        // MeetsEgress column is never read and the property keeps
                                        // its default.
                                        if (bMeetsEgressAnswers && dbReader["MeetsEgress"] != DBNull.Value)
                                            oCWCH.MeetsEgress = (bool)dbReader["MeetsEgress"];
                                        CallWidthHeights.Add(oCWCH);
                                    }
                                }
                            }
                        }


                        // The description itself is the cache key; this cache is separate from the
                        // windowset cache, so the same description can hold different lists in
                        // each.
                        m_CallSizeCache.AddData(CallWidthHeights, ShortDescription);
                    }

                    return CallWidthHeights;
                }
            }
        }

        /// <summary>
        /// Windowset counterpart of GetWindowCallSizeAnswers: same caching and row mapping, but
        /// there is only a stored-procedure path and no MeetsEgress column.
        /// </summary>
        public CallWidthToCallHeightList GetWindowsetCallSizeAnswers(string ShortDescription)
        {
            // Schemas before WindowsetCallSizeSupport get an uncached empty list.
            if (m_eCurrentSchemaVersion < DBSchemaVersions.WindowsetCallSizeSupport)
            {
                return new CallWidthToCallHeightList();
            }
            else
            {
                lock (m_sLocker)
                {
                    CallWidthToCallHeightList CallWidthHeights = m_WindowsetCallSizeCache.GetData(ShortDescription);
                    if (CallWidthHeights == null)
                    {
                        CallWidthHeights = new CallWidthToCallHeightList();
                        using (SqlConnection dbConnection = GetSQLConnection())
                        {
                            // No PKVendorSupport check here: any schema at or above
                            // WindowsetCallSizeSupport is expected to provide this procedure.
                            SqlCommand command = new SqlCommand("GetWindowsetCallSizeAnswers", dbConnection) { CommandType = CommandType.StoredProcedure };
                            command.Parameters.AddWithValue("@ShortDescription", ShortDescription);
                            using (SqlDataReader dbReader = command.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (dbReader.Read())
                                {
                                    CallWidthToCallHeight oCWCH = new CallWidthToCallHeight();

                                    // Null IDs are skipped the same way as for single windows,
                                    // leaving that side at its default.
                                    if (dbReader["CallHeightAnswerID"] != DBNull.Value)
                                        oCWCH.HeightAnswerID = (Guid)dbReader["CallHeightAnswerID"];
                                    if (dbReader["CallWidthAnswerID"] != DBNull.Value)
                                        oCWCH.WidthAnswerID = (Guid)dbReader["CallWidthAnswerID"];

                                    CallWidthHeights.Add(oCWCH);
                                }
                            }
                        }
                        m_WindowsetCallSizeCache.AddData(CallWidthHeights, ShortDescription);
                    }

                    return CallWidthHeights;
                }
            }
        }

        /// <summary>
        /// Returns answer/target-value pairs for one window description and one measurement kind,
        /// cached per pair; unlike the other getters the schema check sits inside the lock.
        /// </summary>
        public DimensionAnswerTargetValueList GetWindowExtraDimensionCallSizeAnswers(string ShortDescription, MeasurementTypes TargetDimensionKind)
        {
            lock (m_sLocker)
            {
                // The key is the description, a colon and the enum name of the kind, so a
                // description "W1" with a kind named K is stored under "W1:K".
                string sKey = ShortDescription + ":" + TargetDimensionKind.ToString();
                DimensionAnswerTargetValueList AnswerTargetValues = m_ExtraCallSizeCache.GetData(sKey);
                if (AnswerTargetValues == null)
                {
                    AnswerTargetValues = new DimensionAnswerTargetValueList();
                    using (SqlConnection dbConnection = GetSQLConnection())
                    {
                        // Below ExtraDimensionCallSizes no query runs, but a connection is still
                        // obtained and the empty list is still cached under the key.
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.ExtraDimensionCallSizes)
                        {
                            SqlCommand command = new SqlCommand("GetWindowExtraDimensionCallSizeAnswers", dbConnection) { CommandType = CommandType.StoredProcedure };
                            command.Parameters.AddWithValue("@ShortDescription", ShortDescription);
                            // The kind is sent as its integer value, while the cache key uses its
                            // name.
                            command.Parameters.AddWithValue("@TargetDimensionKind", (int)TargetDimensionKind);
                            using (SqlDataReader dbReader = command.ExecuteReader(CommandBehavior.CloseConnection))
                            {
                                while (dbReader.Read())
                                {
                                    DimensionAnswerTargetValue oAV = new DimensionAnswerTargetValue();
                                    if (dbReader["AnswerID"] != DBNull.Value)
                                        oAV.AnswerID = (Guid)dbReader["AnswerID"];
                                    // Convert.ToSingle accepts float, real or decimal columns and
                                    // narrows the value to float; a DBNull value leaves
                                    // TargetValue at its default.
                                    if (dbReader["TargetDimensionFloatValue"] != DBNull.Value)
                                        oAV.TargetValue = Convert.ToSingle(dbReader["TargetDimensionFloatValue"]);
                                    AnswerTargetValues.Add(oAV);
                                }
                            }
                        }
                        // Runs on both branches, so an unsupported schema also ends up with a
                        // cached empty list for this key.
                        m_ExtraCallSizeCache.AddData(AnswerTargetValues, sKey);
                    }
                }
                return AnswerTargetValues;
            }
        }

        /// <summary>
        /// Answers true when the cached or freshly loaded list for this description and kind has at
        /// least one entry; it shares the cache, the lock and the query of
        /// GetWindowExtraDimensionCallSizeAnswers.
        /// </summary>
        public bool HasWindowExtraDimensionCallSizeAnswers(string ShortDescription, MeasurementTypes TargetDimensionKind)
        {
            bool bHasWindowExtraDimensionCallSizeAnswers = false;

            var windowExtraCallSizeAnswers = GetWindowExtraDimensionCallSizeAnswers(ShortDescription, TargetDimensionKind);
            if (windowExtraCallSizeAnswers.Count > 0)
                bHasWindowExtraDimensionCallSizeAnswers = true;

            return bHasWindowExtraDimensionCallSizeAnswers;
        }

        /// <summary>
        /// Returns the drawing offsets for a series, product type, shape, base product type and
        /// configuration, using the same zero-wildcard matching as limitation values.
        /// </summary>
        public DrawingOffsetList GetDrawingOffsets(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            // Schemas before DrawingOffsetSupport get an uncached empty list.
            if (m_eCurrentSchemaVersion < DBSchemaVersions.DrawingOffsetSupport)
            {
                return new DrawingOffsetList();
            }
            else
            {
                lock (m_sLocker)
                {
                    // Same key shape as limitation values but without a user flag, because offsets
                    // are not filtered by user kind; SeriesID 12, PType 3, Shape 1, BasePType 0,
                    // PConf 2 give "12|3|1|0|2".
                    string sKey = SeriesID.ToString() + "|" + ((int)PType).ToString()
                        + "|" + ((int)Shape).ToString() + "|" + ((int)BasePType).ToString()
                        + "|" + ((int)PConf).ToString();
                    DrawingOffsetList DrawingOffsets = m_OffsetCache.GetData(sKey);
                    if (DrawingOffsets == null)
                    {
                        DrawingOffsets = new DrawingOffsetList();
                        String strSeriesID = SeriesID.ToString();
                        String strPType = ((int)PType).ToString();
                        String strShape = ((int)Shape).ToString();
                        String strPConf = ((int)PConf).ToString();
                        String strBasePType = ((int)BasePType).ToString();

                        // Zero again acts as the wildcard for each dimension, as the OR pairs in
                        // the inline query below spell out.
                        String strNoSeriesID = 0.ToString();
                        String strNoType = 0.ToString();
                        String strNoShape = 0.ToString();
                        String strNoPConf = 0.ToString();

                        using (SqlConnection dbConnection = GetSQLConnection())
                        {
                            SqlCommand command;
                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.PKVendorSupport)
                            {
                                command = new SqlCommand("GetDrawingOffsets", dbConnection);
                                command.CommandType = CommandType.StoredProcedure;
                                command.Parameters.AddWithValue("@SeriesID", strSeriesID);
                                command.Parameters.AddWithValue("@ProductTypeID", strPType);
                                command.Parameters.AddWithValue("@ShapeID", strShape);
                                command.Parameters.AddWithValue("@PConfID", strPConf);
                                command.Parameters.AddWithValue("@BaseProductTypeID", strBasePType);
                                command.Parameters.AddWithValue("@NoSeriesID", strNoSeriesID);
                                command.Parameters.AddWithValue("@NoType", strNoType);
                                command.Parameters.AddWithValue("@NoShape", strNoShape);
                                command.Parameters.AddWithValue("@NoPConfID", strNoPConf);
                                command.Parameters.AddWithValue("@NoPType", strNoType);
                            }
                            else
                            {
                                // The join to DrawingOffsetTypes supplies the BackendName that
                                // each DrawingOffset is built with.
                                String sqlQuery =
                                    "SELECT dof.*, doft.BackendName FROM DrawingOffsets as dof with (NOLOCK)"
                                    + " INNER JOIN DrawingOffsetTypes as doft with (NOLOCK) on dof.OffsetTypeID = doft.ID WHERE ";

                                sqlQuery += " (SeriesID = " + strSeriesID + " OR SeriesID = " + strNoSeriesID + ")";
                                sqlQuery += " AND (ProductTypeID = " + strPType + " OR ProductTypeID = " + strNoType + ")";
                                sqlQuery += " AND (ShapeID = " + strShape + " OR ShapeID = " + strNoShape + ")";
                                sqlQuery += " AND (ProductConfigurationID = " + strPConf + " OR ProductConfigurationID = " + strNoPConf + ")";
                                sqlQuery += " AND (BaseProductTypeID = " + strBasePType + " OR BaseProductTypeID = " + strNoType + ")";
                                command = new SqlCommand(sqlQuery, dbConnection);
                                command.CommandType = CommandType.Text;
                            }

                            SqlDataReader dbReader = command.ExecuteReader();
                            while (dbReader.Read())
                            {
                                // The offset type ID and its backend name identify the offset;
                                // Convert calls accept any numeric column type here.
                                DrawingOffset oLV = new DrawingOffset(Convert.ToInt32(dbReader["OffsetTypeID"]), Convert.ToString(dbReader["BackendName"]));
                                oLV.SeriesID = Convert.ToInt32(dbReader["SeriesID"]);
                                oLV.Shape = (WindowTypes)Convert.ToInt32(dbReader["ShapeID"]);
                                oLV.ProductType = (ProductTypes)Convert.ToInt32(dbReader["ProductTypeID"]);
                                oLV.BaseProductType = (ProductTypes)Convert.ToInt32(dbReader["BaseProductTypeID"]);
                                oLV.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(dbReader["ProductConfigurationID"]);
                                // OffsetValue is narrowed to float; a DBNull value would make
                                // Convert.ToSingle throw.
                                oLV.Value = Convert.ToSingle(dbReader["OffsetValue"]);

                                DrawingOffsets.Add(oLV);
                            }
                            dbReader.Close();
                        }

                        // Stored even when empty, under the key built above.
                        m_OffsetCache.AddData(DrawingOffsets, sKey);
                    }

                    return DrawingOffsets;
                }
            }
        }

        /// <summary>
        /// Loads the question groups for one wrap, each with its questions and each question with
        /// its answers, then applies default answers across the whole list.
        /// </summary>
        public QuestionGroupList GetWrappingQuestions(int WrapID, int WID)
        {
            String sqlCommand;
            QuestionGroup oGroup = null;
            QuestionGroupList oGroupList = null;

            oGroupList = new QuestionGroupList();
            String sGroupName;
            using (SqlConnection dbConnection = GetSQLConnection())
            {
                SqlCommand command;
                // The stored procedure and the inline query must return the same columns, since
                // the reader loop below reads them by name either way.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.PKVendorSupport)
                {
                    command = new SqlCommand("GetWrappingQuestions", dbConnection);
                    command.CommandType = CommandType.StoredProcedure;
                }
                else
                {
                    sqlCommand = "SELECT WrappingQuestions.*,WrappingQuestionGroups.groupname, WrappingQuestionGroups.backendname as groupbackendname, DefaultAnswer, WrappingQuestionGroups.GroupOrder, WrappingQuestionGroups.GroupID ";
                    // Optional columns are added only for schemas that have them; the reader
                    // checks the same versions before touching those columns.
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.RemoteExposer)
                    {
                        sqlCommand = sqlCommand + ", IncludeInAttributeDisplay ";
                    }
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.DefaultQuestionGroupExpansionState)
                    {
                        sqlCommand = sqlCommand + ", WrappingQuestionGroups.DefaultExpandedState ";
                    }
                    sqlCommand = sqlCommand +
                        "FROM (WrappingQuestionGroups WITH (NOLOCK) INNER JOIN WrappingQuestions  with (NOLOCK) ON WrappingQuestionGroups.GroupID = WrappingQuestions.GroupID) INNER JOIN WrapToQuestions with (NOLOCK)  ON WrappingQuestions.QuestionID = WrapToQuestions.QuestionID " +
                        "where WrapToQuestions.WrapID = @WrapID";
                    // Ordering keeps each group's rows together, which the grouping loop below
                    // relies on: it starts a new group whenever GroupName changes between
                    // consecutive rows.
                    sqlCommand = sqlCommand + " order by GroupOrder,  WrappingQuestions.GroupID, QuestionOrder";

                    command = new SqlCommand(sqlCommand, dbConnection);
                    command.CommandType = CommandType.Text;
                }

                // @WrapID is added after either branch, typed as int, so the procedure and the
                // inline query receive the same parameter.
                SqlParameter oWID = new SqlParameter("@WrapID", System.Data.SqlDbType.Int);
                oWID.Value = WrapID;
                command.Parameters.Add(oWID);
                SqlDataReader dbReader = command.ExecuteReader();
                sGroupName = "";
                while (dbReader.Read())
                {
                    // A change of group name closes the previous group by adding it to the list
                    // and opens a new one from the current row's group columns.
                    if (sGroupName != (String)dbReader["GroupName"])
                    {
                        if (oGroup != null)
                        {
                            oGroupList.Add(oGroup);
                        }
                        oGroup = new QuestionGroup();
                        oGroup.BackendName = Convert.ToString(dbReader["groupbackendname"]);
                        oGroup.ID = (Guid)dbReader["GroupID"];
                        // The group name goes through the translator keyed by the group ID and the
                        // "GroupName" field; sGroupName below keeps the untranslated name, so
                        // grouping compares raw database values.
                        oGroup.Name = DataAccessStatic.Translate(Convert.ToString(dbReader["GroupName"]), TranslationTables.QuestionGroups, oGroup.ID.ToString(), "GroupName", this.m_bEnableTranslator, this.m_oTranslator);
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.MajorVersion_3_7_8_7H)
                            DataAccessStatic.AddInfoLinks("WrappingQuestionGroups", oGroup, dbReader, TranslationTables.QuestionGroups, oGroup.ID.ToString(), this.m_bEnableTranslator, this.m_oTranslator);

                        if (dbReader["GroupOrder"] != System.DBNull.Value)
                        {
                            oGroup.GroupOrder = (int)dbReader["GroupOrder"];
                        }
                        sGroupName = Convert.ToString(dbReader["GroupName"]);

                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.DefaultQuestionGroupExpansionState)
                        {
                            // DefaultExpandedState is unboxed as byte, so the column must be
                            // tinyint; Enum.ToObject then maps that number onto ExpandedState.
                            oGroup.CurrentState = (ExpandedState)Enum.ToObject(typeof(ExpandedState), (byte)dbReader["DefaultExpandedState"]);
                        }

                    }
                    Question oQuestion = new Question();
                    // The int is unboxed and converted, so 0 gives false and any other value gives
                    // true; the same holds for uomConversion and Visible.
                    oQuestion.CausesRedraw = Convert.ToBoolean((int)dbReader["CausesRedraw"]);
                    oQuestion.QuestionID = (Guid)dbReader["QuestionID"];
                    oQuestion.QuestionType = (QuestionTypes)dbReader["QuestionType"];
                    oQuestion.UOMConversion = Convert.ToBoolean((int)dbReader["uomConversion"]);
                    oQuestion.DisplayName = DataAccessStatic.Translate(Convert.ToString(dbReader["DisplayName"]), TranslationTables.TableWrappingQuestions,
                        oQuestion.QuestionID.ToString(), "DisplayName", this.m_bEnableTranslator, this.m_oTranslator);

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.MajorVersion_3_7_8_7H)
                        DataAccessStatic.AddInfoLinks(oQuestion, dbReader, TranslationTables.TableWrappingQuestions, oQuestion.QuestionID.ToString(), this.m_bEnableTranslator, this.m_oTranslator);

                    // Visible and DefaultVisible start equal, which lets later code compare the
                    // current visibility against the stored default.
                    Boolean bVisible = Convert.ToBoolean((int)dbReader["Visible"]);
                    oQuestion.Visible = bVisible;
                    oQuestion.DefaultVisible = bVisible;
                    oQuestion.BackendName = Convert.ToString(dbReader["BackendName"]);
                    if (dbReader["DefaultAnswer"] != System.DBNull.Value)
                    {
                        oQuestion.DefaultAnswer = (String)dbReader["DefaultAnswer"];
                    }
                    // Both conditions must hold: the column only exists from RemoteExposer on, and
                    // a DBNull value leaves the property at its default.
                    if ((m_eCurrentSchemaVersion >= DBSchemaVersions.RemoteExposer) && (dbReader["IncludeInAttributeDisplay"] != System.DBNull.Value))
                    {
                        oQuestion.IncludeInAttributeDisplay = Convert.ToBoolean(dbReader["IncludeInAttributeDisplay"]);
                    }
                    if ((m_eCurrentSchemaVersion >= DBSchemaVersions.QuestionConsistencyCheck))
                    {
                        if ((dbReader["ConsistencyCheck"] != System.DBNull.Value))
                        {
                            oQuestion.CheckConsistency = Convert.ToBoolean(dbReader["ConsistencyCheck"]);
                        }
                        if ((dbReader["ConsistencyCheckLockedForExternal"] != System.DBNull.Value))
                        {
                            oQuestion.InconsistencyCheckLocked = Convert.ToBoolean(dbReader["ConsistencyCheckLockedForExternal"]);
                        }
                    }
                    if (dbReader["QuestionOrder"] != System.DBNull.Value)
                    {
                        oQuestion.QuestionOrder = (int)dbReader["QuestionOrder"];
                    }
                    // If ExcludeFromHash is missing from the result set or is not an int, the
                    // exception is swallowed and the property keeps its prior value; the next
                    // block treats UnansweredStopType the same way.
                    try
                    {
                        if ((dbReader["ExcludeFromHash"] != System.DBNull.Value))
                        {
                            oQuestion.ExcludeFromHash = Convert.ToBoolean((int)dbReader["ExcludeFromHash"]);
                        }
                    }
                    catch
                    {
                    }
                    try
                    {
                        if ((dbReader["UnansweredStopType"] != System.DBNull.Value))
                        {
                            oQuestion.UnansweredStopType = (StopTypeEnum)((int)dbReader["UnansweredStopType"]);
                        }
                    }
                    catch
                    {
                    }
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.MajorVersion_3_7_8_7H && dbReader["AllowDrawingPreview"] != System.DBNull.Value)
                    {
                        oQuestion.AllowDrawingPreview = Convert.ToBoolean(dbReader["AllowDrawingPreview"]);
                    }

                    // Every wrapping question starts with CommonLogicValues.Empty; nothing in this
                    // loop sets another value.
                    oQuestion.CommonLogicValue = CommonLogicValues.Empty;

                    // Runs a separate query on a new connection for each question while this
                    // reader is still open, so a wrap with 20 questions costs 21 queries.
                    LoadWrapAnswers(oQuestion, WrapID);
                    if (dbReader["DefaultAnswer"] != System.DBNull.Value)
                    {
                        oQuestion.DefaultAnswer = (String)dbReader["DefaultAnswer"];
                    }

                    // oGroup is set whenever the first row is read, so every row's question lands
                    // in the group opened for it or for an earlier row with the same name.
                    oGroup.Questions.Add(oQuestion);
                }
                dbReader.Close();
                // The last group is added here because the loop only adds a group when the next
                // one begins; with no rows oGroup stays null and the list stays empty.
                if (oGroup != null && oGroup.Questions.Count > 0)
                {
                    oGroupList.Add(oGroup);
                }
            }

            // Runs after the connection is disposed, over the complete list, using the application
            // configuration.
            DataAccessStatic.SetDefaultAnswer(oGroupList, m_oAppConfig);

            return oGroupList;
        }

        /// <summary>
        /// Looks up the conversion whose ID equals the enum's integer value; returns false when no
        /// record matches, otherwise that record's Completed flag.
        /// </summary>
        public bool HasDeferredConversionCompleted(DeferredConversion deferredConversion)
        {
            bool bHasDeferredConversionCompleted = false;

            var deferredConversion6_0 = GetDeferredConversionData().FirstOrDefault(deferredConversionData => deferredConversionData.ID == (int)deferredConversion);
            if (deferredConversion6_0 != null)
                bHasDeferredConversionCompleted = deferredConversion6_0.Completed;

            return bHasDeferredConversionCompleted;
        }

        /// <summary>
        /// Fills question.Answers with the answers linked to this wrap and question, in
        /// AnswerOrder, and sets question.HasHelp when any answer has a help image.
        /// </summary>
        private void LoadWrapAnswers(Question question, int WrapID)
        {
            String sqlCommand;
            using (SqlConnection dbConnection = GetSQLConnection())
            {
                SqlCommand command;
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.PKVendorSupport)
                {
                    command = new SqlCommand("LoadWrapAnswers", dbConnection);
                    command.CommandType = CommandType.StoredProcedure;
                }
                else
                {
                    sqlCommand = "SELECT WrappingAnswers.*, WrapQuestionsToAnswers.leadtime " +
                         "FROM (WrappingAnswers  with (NOLOCK) INNER JOIN WrapQuestionsToAnswers with (NOLOCK)  ON WrappingAnswers.AnswerID = WrapQuestionsToAnswers.AnswerID) INNER JOIN WrappingQuestions with (NOLOCK)  ON WrapQuestionsToAnswers.QuestionID = WrappingQuestions.QuestionID " +
                         "WHERE (((WrapQuestionsToAnswers.WrapID)=@WrapID) AND ((WrapQuestionsToAnswers.QuestionID) = @QuestionID)) " +
                         "order by WrappingAnswers.AnswerOrder ";
                    command = new SqlCommand(sqlCommand, dbConnection);
                    command.CommandType = CommandType.Text;
                }
                // Both parameters are added for either branch, so the stored procedure receives
                // @WrapID and @QuestionID just like the inline query.
                SqlParameter oWID = new SqlParameter("@WrapID", System.Data.SqlDbType.Int);
                oWID.Value = WrapID;
                command.Parameters.Add(oWID);

                SqlParameter oQID = new SqlParameter("@QuestionID", System.Data.SqlDbType.UniqueIdentifier);
                oQID.Value = question.QuestionID;
                command.Parameters.Add(oQID);
                // CloseConnection closes the connection when the reader is disposed at the end of
                // this block.
                using (SqlDataReader dbReader = command.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (dbReader.Read())
                    {
                        Answer oAnswer = new Answer();
                        oAnswer.ID = (Guid)dbReader["AnswerID"];

                        if (dbReader["HelpImage"] != System.DBNull.Value)
                        {
                            oAnswer.HelpImage = (String)dbReader["HelpImage"];
                            // HasHelp is only ever set to true here; if no answer has a help image
                            // the question's existing value stays as it was.
                            question.HasHelp = true;
                        }

                        if (dbReader["HelpDescription"] != System.DBNull.Value)
                        {
                            oAnswer.HelpDescription = DataAccessStatic.Translate(dbReader["HelpDescription"].ToString(), TranslationTables.Answers,
                                oAnswer.ID.ToString(), "HelpDescription", this.m_bEnableTranslator, this.m_oTranslator);

                        }

                        oAnswer.DisplayName = DataAccessStatic.Translate(dbReader["DisplayName"].ToString(), TranslationTables.Answers,
                            oAnswer.ID.ToString(), "DisplayName", this.m_bEnableTranslator, this.m_oTranslator);

                        if (dbReader["BackendName"] != System.DBNull.Value)
                        {
                            oAnswer.BackendName = (String)dbReader["BackendName"];
                        }
                        else
                        {
                            // Without a backend name the untranslated display name from the row
                            // becomes the backend name, not the translated one assigned just
                            // above.
                            oAnswer.BackendName = (String)dbReader["DisplayName"];
                        }
                        // A missing CustomReportValue column or a non-string value is swallowed,
                        // leaving CustomReportValue unchanged.
                        try
                        {
                            if ((dbReader["CustomReportValue"] != System.DBNull.Value))
                            {
                                oAnswer.CustomReportValue = (String)dbReader["CustomReportValue"];
                            }
                        }
                        catch
                        {
                        }
                        if (dbReader["FloatValue"] != System.DBNull.Value)
                        {
                            // The unboxing cast requires the column to come back as double (SQL
                            // float); the value is then narrowed to float.
                            double fFloatValue = (double)dbReader["FloatValue"];
                            oAnswer.FloatValue = (float)fFloatValue;

                        }
                        // A DBNull string value becomes null before translation, and the answer's
                        // StringValue is assigned only when the translated result is not null.
                        String sStringValue = (dbReader["StringValue"] != System.DBNull.Value) ? dbReader["StringValue"].ToString() : null;
                        sStringValue = DataAccessStatic.Translate(sStringValue, TranslationTables.Answers, oAnswer.ID.ToString(), "StringValue", m_bEnableTranslator, m_oTranslator);
                        if (sStringValue != null)
                        {
                            oAnswer.StringValue = sStringValue;
                        }
                        Boolean bVisisble = Convert.ToBoolean((int)dbReader["Visible"]);
                        oAnswer.Visible = bVisisble;
                        oAnswer.DefaultVisible = bVisisble;
                        // LeadTime comes from the WrapQuestionsToAnswers join in the inline query
                        // and must be an int.
                        oAnswer.LeadTime = (int)dbReader["LeadTime"];
                        // Hover text is read only when the schema supports it according to
                        // DataAccessStatic.HasAnswerHoverText and the Text column is not null.
                        if (DataAccessStatic.HasAnswerHoverText(m_eCurrentSchemaVersion) && (dbReader["Text"] != System.DBNull.Value))
                        {
                            oAnswer.HoverText = DataAccessStatic.Translate(dbReader["Text"].ToString(), TranslationTables.AnswerToolTips, oAnswer.ID.ToString(), "Text", m_bEnableTranslator, m_oTranslator);
                        }

                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.MajorVersion_3_7_8_7H)
                            DataAccessStatic.AddInfoLinks(oAnswer, dbReader, TranslationTables.Answers, oAnswer.ID.ToString(), m_bEnableTranslator, m_oTranslator);

                        question.Answers.Add(oAnswer);
                    }
                }
            }
        }

        /// <summary>
        /// Returns a new MullWindowGroups on every call, typed as object; no database access and no
        /// lock.
        /// </summary>
        public object GetMullWindowGroupObject()
        {
            return new MullWindowGroups();
        }
    }
}
