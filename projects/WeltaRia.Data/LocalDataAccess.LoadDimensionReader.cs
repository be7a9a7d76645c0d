/*
 * Loads dimension, answer and window set definitions from the local database connection, and
 * prices a size by interpolating over a dimension price grid. GetWindowSet is the main path. It
 * applies the product filter check, then tries the brand's PK data cache, then a per-instance
 * window set cache. Only after both miss does it query windowsets and related tables, and it
 * stores a clone of each fresh load for later hits. Optional columns are read only when
 * m_eCurrentSchemaVersion is new enough to contain them. The window set name and load methods
 * serialize on m_oLocker, and they prefer a client-specific alternate description over the stored
 * name. Pricing runs four nearest-corner queries around the requested width and height and
 * interpolates between the corner prices.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using SchemaVersions = WeltaRia.DBSchemaVersions;
using PKError = ZALDETIA.PKError;

namespace WeltaRia.Data
{
    public partial class LocalDataAccess : IAppDataAccess
    {
        /// <summary>
        /// Builds one Dimension from the row the reader is already positioned on; the caller owns
        /// the reader and advances it. Values are copied out immediately, so the returned object
        /// does not depend on the reader afterwards. LoadRequireAllUnits lets a caller whose query
        /// lacks RequireAllUnitsInWindowSetSelected skip that column.
        /// </summary>
        private Dimension LoadDimensionReader(IDataReader reader, TranslationTables eTranslationTable, bool LoadRequireAllUnits)
        {
            var oDim = new Dimension();

            // DimensionID, uomConvert, DisplayName, locked, MeasurementType, QuestionType,
            // DimensionValue, Visible and DimensionOrder are read without a DBNull check, so a
            // null in any of them makes the conversion throw and the whole dimension fails to
            // load.
            oDim.DimensionID = new Guid(reader["DimensionID"].ToString());
            oDim.ConvertUOM = Convert.ToBoolean(Convert.ToInt32(reader["uomConvert"]));
            // The ID is parsed first because the translator keys the DisplayName lookup on the
            // dimension ID string and the column name.
            oDim.DisplayName = DataAccessStatic.Translate(reader["DisplayName"].ToString(), eTranslationTable, oDim.DimensionID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator);
            oDim.Locked = Convert.ToBoolean(Convert.ToInt32(reader["locked"]));
            oDim.MeasurementKind = (MeasurementTypes)Convert.ToInt32(reader["MeasurementType"]);
            oDim.QuestionType = (QuestionTypes)Convert.ToInt32(reader["QuestionType"]);
            // CommonLogicValue is optional; when it is null the property keeps whatever default
            // Dimension gives it.
            if (reader["CommonLogicValue"] != System.DBNull.Value)
            {
                oDim.CommonLogicValue = (WeltaRia.CommonLogicValues)Convert.ToInt32(reader["CommonLogicValue"]);
            }

            // Each optional column is guarded by the schema version that introduced it, so a
            // database on an older schema is never asked for a column it lacks. A null value
            // leaves the property at its default.
            if (m_eCurrentSchemaVersion >= SchemaVersions.Version3 && reader["IncludeInAttributeDisplay"] != System.DBNull.Value)
            {
                oDim.IncludeInAttributeDisplay = Convert.ToBoolean(reader["IncludeInAttributeDisplay"]);
            }

            if (m_eCurrentSchemaVersion >= SchemaVersions.Version33)
            {
                if (reader["ConsistencyCheck"] != System.DBNull.Value)
                {
                    oDim.CheckConsistency = Convert.ToBoolean(reader["ConsistencyCheck"]);
                }
                if (reader["ConsistencyCheckLockedForExternal"] != System.DBNull.Value)
                {
                    oDim.InconsistencyCheckLocked = Convert.ToBoolean(reader["ConsistencyCheckLockedForExternal"]);
                }
            }

            // All three conditions must hold; when LoadRequireAllUnits is false the column is not
            // touched even on a new enough schema.
            if (LoadRequireAllUnits && m_eCurrentSchemaVersion >= SchemaVersions.Version10 && reader["RequireAllUnitsInWindowSetSelected"] != System.DBNull.Value)
            {
                oDim.RequireAllUnitsInWindowSetSelected =
                    Convert.ToBoolean(reader["RequireAllUnitsInWindowSetSelected"]);
            }

            // Any exception while reading BackendName, including an absent column, is swallowed.
            // In that case, and when the value is null, BackendName becomes the raw DisplayName
            // before translation, so it never depends on the translator.
            try
            {
                if (reader["BackendName"] != System.DBNull.Value)
                {
                    oDim.BackendName = (string)reader["BackendName"];
                }
                else
                {
                    //  function initially written for ParadigmPLUS database >= 1.0.8.0 - so since we're
                    //  now checking to verify we're 1.0.6.0 or greater, add the logic to handle when this
                    //  may not be available.
                    oDim.BackendName = reader["DisplayName"].ToString();
                }
            }
            catch
            {
                //  function initially written for ParadigmPLUS database >= 1.0.8.0 - so since we're
                //  now checking to verify we're 1.0.6.0 or greater, add the logic to handle when this
                //  may not be available.
                oDim.BackendName = reader["DisplayName"].ToString();
            }

            //Only Control dimensions should support this field, so that's how we are verifying them here
            if (m_eCurrentSchemaVersion >= SchemaVersions.Version14 && reader["UnansweredStopType"] != System.DBNull.Value)
            {
                oDim.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(reader["UnansweredStopType"]);
            }

            if (m_eCurrentSchemaVersion >= SchemaVersions.Version25 && reader["ShowAlternateUOM"] != System.DBNull.Value)
            {
                oDim.ShowAlternateUOM = Convert.ToBoolean(reader["ShowAlternateUOM"]);
            }

            // we can't count on MeasurementType to determine whether we should load text help
            // since MeasurementType can only == Inch, Meter, DBU
            if (m_eCurrentSchemaVersion >= SchemaVersions.Version66)
            {
                // Info links are read from the same reader row, so the caller's query must select
                // the help columns AddInfoLinks expects whenever the schema is Version66 or later.
                DataAccessStatic.AddInfoLinks(oDim, reader, eTranslationTable, oDim.DimensionID.ToString(), m_bEnableTranslator, m_oTranslator);
            }

            // The stored value is read as double and narrowed to float. It is recorded as answered
            // by the user, so a loaded value counts as an explicit answer rather than a default.
            var newValue = Convert.ToDouble(reader["DimensionValue"]);
            oDim.SetValueAndAnsweredBy((float)newValue, AnsweredBy.User);
            oDim.Visible = Convert.ToBoolean(Convert.ToInt32(reader["Visible"]));
            oDim.Order = Convert.ToInt32(reader["DimensionOrder"]);

            return (oDim);
        }
        /// <summary>
        /// Appends one Answer per DataRow to dimension.Answers in row order, keeping any answers
        /// already present. Nothing here removes duplicates, so loading the same rows twice doubles
        /// the list.
        /// </summary>
        private void LoadDimensionAnswerRows(Dimension dimension, DataRowCollection Rows)
        {
            foreach (DataRow dr in Rows)
            {
                var oAnswer = new Answer();

                oAnswer.ID = new Guid(dr["AnswerID"].ToString());
                // DisplayName is cast directly, so a null DisplayName throws; BackendName falls
                // back to it when null.
                oAnswer.DisplayName = (string)dr["DisplayName"];
                if (!dr.IsNull("BackendName"))
                {
                    oAnswer.BackendName = (string)dr["BackendName"];
                }
                else
                {
                    oAnswer.BackendName = (string)dr["DisplayName"];
                }

                // A null AnswerOrder leaves Order at the Answer default, so such answers do not
                // get a position from the row.
                if (dr["AnswerOrder"] != System.DBNull.Value)
                {
                    oAnswer.Order = Convert.ToInt32(dr["AnswerOrder"]);
                }


                var newValue = Convert.ToDouble(dr["FloatValue"]);
                oAnswer.FloatValue = (float)newValue;

                // The loaded visibility is kept twice: Visible may change later, while
                // DefaultVisible remembers the value as loaded.
                var visible = Convert.ToBoolean(Convert.ToInt32(dr["Visible"]));

                oAnswer.Visible = visible;
                oAnswer.DefaultVisible = visible;
                dimension.Answers.Add(oAnswer);

                // Help image and description exist only from Version10 onward; nulls leave both
                // unset.
                if (m_eCurrentSchemaVersion >= SchemaVersions.Version10)
                {
                    if (dr["HelpImage"] != System.DBNull.Value)
                    {
                        oAnswer.HelpImage = (string)dr["HelpImage"];
                    }
                    if (dr["HelpDescription"] != System.DBNull.Value)
                    {
                        oAnswer.HelpDescription = (string)dr["HelpDescription"];
                    }
                }
            }
        }
        /// <summary>
        /// Returns the client's alternate description when one exists, otherwise the Name column.
        /// It returns an empty string when no window set has that ID.
        /// </summary>
        public string GetWindowSetFullName(int WindowSetID)
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetFullName");

                // The alternate description wins whenever it is non-null, so this and
                // GetWindowSetName return the same text for a window set that has one.
                string retval = DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WindowSetID, new OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
                if (retval != null)
                {
                    DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                    return retval;
                }

                string cmd = "select Name from windowsets where windowsetID = @WindowsetID";
                // Stays empty when the query finds no row, so callers cannot tell a missing ID
                // from an empty name.
                string fullName = "";
                using (var command = DBFactory.GetCommand(m_ProviderType, cmd, pplusConn))
                {
                    command.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@WindowsetID", WindowSetID.ToString()));

                    command.CommandType = CommandType.Text;
                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            fullName = (string)reader["NAME"];
                        }
                    }

                    DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                    return fullName;
                }
            }
        }

        /// <summary>
        /// Same lookup order as GetWindowSetFullName, but it falls back to DISPNAME instead of
        /// Name.
        /// </summary>
        public string GetWindowSetName(int WindowSetID)
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetName");

                string retval = DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WindowSetID, new OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
                if (retval != null)
                {
                    DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                    return retval;
                }

                var sDispName = "";
                string cSql = "select DISPNAME, Name from windowsets where windowsetID = " + WindowSetID.ToString();
                using (var command = DBFactory.GetCommand(m_ProviderType, cSql, pplusConn))
                {
                    command.CommandType = CommandType.Text;

                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // A null DISPNAME becomes an empty string through DBNull's ToString.
                            sDispName = reader["DISPNAME"].ToString();
                        }
                    }

                    DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                    return sDispName;
                }
            }
        }

        
        /// <summary>
        /// Loads without the product filter check.
        /// </summary>
        public object GetWindowSet(int WSID)
        {
            return GetWindowSet(WSID, false);
        }

        /// <summary>
        /// Returns the window set for WSID, or null when the windowsets table has no such row. A
        /// hit in either cache returns a clone bound to this instance. A miss builds the object
        /// from the database and stores a clone of it in m_WindowSetCache. For window set objects,
        /// each call, hits included, then reapplies the alternate description, product groups and
        /// InitializeWrap. The whole call holds m_oLocker, which is re-entrant for the same thread,
        /// so the nested GetWindowSetFullName call and the GetWindowSet callback passed to
        /// MergeWithTemplateWindowSets do not deadlock.
        /// </summary>
        public object GetWindowSet(int WSID, bool checkProductFilters)
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSet");

                // We want to throw the exception specifically when Product filters is on and the Windowset is a filtered windowset
                if (checkProductFilters && oClientInfo != null && GetFilteredWindowSetIDs().Contains(WSID))
                {
                    // The check is skipped when oClientInfo is null. When it applies, the
                    // exception text carries both the full name and the ID of the hidden window
                    // set.
                    string wsName = GetWindowSetFullName(WSID);
                    throw new FilteredWindowsetException(string.Format(Strings.WindowSetHidden, wsName, WSID));
                }

                // The PK data cache is per brand, keyed by m_iCurrentBrandID. It may be null, for
                // example before it has been built.
                PKCachedData oPKData = DataAccessStatic.GetPKDataCache(m_oPKDataCache, m_iCurrentBrandID);
                AWindowset retval = null;

                // While CreatingPKCache is true the PK cache is bypassed, so entries being built
                // are loaded from the database rather than from a half-filled cache.
                if (!CreatingPKCache && oPKData != null && oPKData.WindowSetCacheClass.ContainsKey(WSID))
                {
                    var cachedObjectType = oPKData.WindowSetCacheClass[WSID];
                    // Clone(this) gives the caller its own copy, so changes to the returned window
                    // set never reach the cached template.
                    retval = cachedObjectType.Clone(this);
                    FillWindowSetProperties(retval);
                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.WindowSet, WSID.ToString(), true, cachedObjectType, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                }
                else
                {
                    // The local cache is created on the first miss. That first call therefore
                    // skips the lookup and goes straight to the database.
                    if (m_WindowSetCache == null)
                    {
                        m_WindowSetCache = new ZALDETIACacheGeneric<int, AWindowset>();
                    }
                    else
                    {
                        var cachedObjectType = m_WindowSetCache.GetData(WSID);
                        if (cachedObjectType != null)
                        {
                            retval = cachedObjectType.Clone(this);
                            FillWindowSetProperties(retval);
                        }
                    }

                    if (retval == null)
                    {
                        // The column list grows with the schema version: Version6 adds the
                        // foreign-key columns and Version54 adds FlankerCallSizeAvailability.
                        string sql1 = "select Moniker, DISPNAME, NAME, TreeID, Facing, Stackable, KeepGrowVisible, CenterStack, MullsDefineStandard";
                        if (m_eCurrentSchemaVersion >= SchemaVersions.Version6)
                        {
                            sql1 += ", ShapeID, ProductTypeID, SeriesID, ProductConfigurationID, BaseProductTypeID, ObjectTypeID";
                        }
                        if (m_eCurrentSchemaVersion >= SchemaVersions.Version54)
                        {
                            sql1 += ", FlankerCallSizeAvailability";
                        }

                        sql1 += " from windowsets where windowsetid = " + WSID;

                        using (var command = DBFactory.GetCommand(m_ProviderType, sql1, pplusConn))
                        {
                            // Row values are copied into locals and the reader is closed before
                            // any follow-up work. As a result, the later queries on pplusConn
                            // (class lookup, standards, WID, dimensions) run with no reader open
                            // on that connection.
                            bool foundIt = false;
                            string tempMoniker = null;
                            string tempDispName = null;
                            string tempName = null;
                            int tempTreeID = -1;
                            // DBNull.Value marks "not present". On schemas older than Version6
                            // these stay DBNull, so the matching properties are never assigned
                            // below.
                            object tempProductConfig = DBNull.Value;
                            object tempShape = DBNull.Value;
                            object tempProductType = DBNull.Value;
                            object tempSeries = DBNull.Value;
                            object tempBaseProductType = DBNull.Value;
                            object tempObjectType = DBNull.Value;
                            FacingTypes tempFacing = FacingTypes.Independent;
                            bool tempStackable = false;
                            bool tempKeepGrowVisible = false;
                            bool tempCenterStack = false;
                            object tempMullsDefineStandard = DBNull.Value;
                            // Defaults to Independent when the schema predates Version54 or the
                            // column is null.
                            FlankerCallSizeAvailability tempFCSA = FlankerCallSizeAvailability.Independent;

                            using (var reader = command.ExecuteReader())
                            {
                                if (reader.Read())
                                {
                                    foundIt = true;

                                    tempMoniker = (string)reader["Moniker"];
                                    tempDispName = reader["DISPNAME"].ToString();
                                    tempName = reader["Name"].ToString();
                                    tempTreeID = Convert.ToInt32(reader["TreeID"]);

                                    if (m_eCurrentSchemaVersion >= SchemaVersions.Version6)
                                    {
                                        //Handle null values for the foreign keys
                                        tempProductConfig = reader["ProductConfigurationID"];
                                        tempShape = reader["ShapeID"];
                                        tempProductType = reader["ProductTypeID"];
                                        tempSeries = reader["SeriesID"];
                                        tempBaseProductType = reader["BaseProductTypeID"];
                                        tempObjectType = reader["ObjectTypeID"];
                                    }

                                    tempFacing = (FacingTypes)Convert.ToInt32(reader["Facing"]);
                                    tempStackable = Convert.ToBoolean(Convert.ToInt32(reader["Stackable"]));
                                    tempKeepGrowVisible = Convert.ToBoolean(Convert.ToInt32(reader["KeepGrowVisible"]));
                                    tempCenterStack = Convert.ToBoolean(Convert.ToInt32(reader["CenterStack"]));
                                    tempMullsDefineStandard = reader["MullsDefineStandard"];
                                    if (m_eCurrentSchemaVersion >= SchemaVersions.Version54 && reader["FlankerCallSizeAvailability"] != DBNull.Value)
                                    {
                                        // The column is read as a byte and mapped through
                                        // Enum.ToObject, so its stored value must fit 0 to 255 or
                                        // Convert.ToByte throws.
                                        tempFCSA = (FlankerCallSizeAvailability)Enum.ToObject(typeof(FlankerCallSizeAvailability), Convert.ToByte(reader["FlankerCallSizeAvailability"]));
                                    }
                                }
                            }

                            // When no row was found, retval stays null, nothing is cached, and a
                            // later call queries the database again.
                            if (foundIt)
                            {
                                // The concrete class is chosen from WSID and Moniker. Each fresh
                                // load gets a new Guid ID, while WSID keeps the database key.
                                retval = (AWindowset)GetWindowSetClass(WSID, tempMoniker);

                                retval.Moniker = tempMoniker;
                                retval.ID = Guid.NewGuid();
                                retval.WSID = WSID;

                                FillWindowSetProperties(retval);

                                //If its not Null, then we can log a cache miss, otherwise PKDLL hasn't started yet
                                if (oPKData != null)
                                {
                                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.WindowSet, WSID.ToString(), false, retval, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                                }

                                // Display name and name are translated separately, keyed by WSID
                                // and the column names DispName and Name.
                                retval.DisplayName = DataAccessStatic.Translate(tempDispName, TranslationTables.Windowset, retval.WSID.ToString(), "DispName", m_bEnableTranslator, m_oTranslator);
                                retval.Name = DataAccessStatic.Translate(tempName, TranslationTables.Windowset, retval.WSID.ToString(), "Name", m_bEnableTranslator, m_oTranslator);
                                retval.TreeID = tempTreeID;

                                if (m_eCurrentSchemaVersion >= SchemaVersions.Version6)
                                {
                                    //Same note goes here as above - we are checking for non-null values, and if not null, we will assume the cast from
                                    //DB float / double / int is the same
                                    if (tempProductConfig != DBNull.Value)
                                    {
                                        retval.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(tempProductConfig);
                                    }
                                    if (tempShape != DBNull.Value)
                                    {
                                        retval.Shape = (WindowTypes)Convert.ToInt32(tempShape);
                                    }
                                    if (tempProductType != DBNull.Value)
                                    {
                                        retval.ProductType = (ProductTypes)Convert.ToInt32(tempProductType);
                                    }
                                    if (tempSeries != DBNull.Value)
                                    {
                                        retval.SeriesID = Convert.ToInt32(tempSeries);
                                    }
                                    if (tempBaseProductType != DBNull.Value)
                                    {
                                        retval.BaseProductType = (ProductTypes)Convert.ToInt32(tempBaseProductType);
                                    }
                                    if (tempObjectType != DBNull.Value)
                                    {
                                        retval.ObjectType = (WindowObjectTypes)Convert.ToInt32(tempObjectType);
                                    }
                                }

                                retval.Facing = tempFacing;
                                // Independent facing counts as unanswered; any other facing value
                                // from the database counts as a user answer.
                                retval.FacingAnsweredBy = retval.Facing == FacingTypes.Independent ? AnsweredBy.None : AnsweredBy.User;
                                retval.Stackable = tempStackable;
                                retval.KeepGrowVisible = tempKeepGrowVisible;
                                retval.AllowCenterStack = tempCenterStack;
                                retval.FlankerCallSizeAvailability = tempFCSA;

                                // Parent tree info, standards and the inclusion-based stackable
                                // override apply only to objects whose ObjectType is Windowset.
                                if (retval.ObjectType == WindowObjectTypes.Windowset)
                                {
                                    DataAccessStatic.SetWindowsetParentTreeInfo(retval, m_ProviderType, m_eCurrentSchemaVersion, pplusConn);

                                    retval.Standards = GetAllWindowSetStandards(WSID);

                                    if (retval.Stackable)
                                    {
                                        //if this windowset has an inclusion or has inclusions in its tree, its
                                        //not stackable, so check number of times the ws displays in the tree
                                        retval.Stackable = GetWindowSetInclusionCount(WSID) == 0;
                                    }
                                }

                                // If we're using product group dates (scheme 4 or better is required for this)
                                // then get the associated WID
                                if ((m_oAppConfig == null || m_oAppConfig.UseProductGroupDates) && m_eCurrentSchemaVersion >= SchemaVersions.Version4
                                    && retval.ObjectType == WindowObjectTypes.Windowset)
                                {
                                    // Loads the associated WID when UseProductGroupDates is on, or
                                    // when there is no app config at all. ExecuteScalar returns
                                    // null for no row and DBNull for a null value, and both leave
                                    // AssociatedWID unset; with several rows only the first WID is
                                    // used.
                                    sql1 = "select WID from WindowsToWindowSets where WSID = " + Convert.ToString(WSID);
                                    using (var command2 = DBFactory.GetCommand(m_ProviderType, sql1, pplusConn))
                                    {
                                        object result = command2.ExecuteScalar();
                                        if (result != DBNull.Value && result != null)
                                        {
                                            retval.AssociatedWID = Convert.ToInt32(result);
                                        }
                                    }
                                }

                                if (tempMullsDefineStandard != DBNull.Value)
                                {
                                    // A value that fails to convert is ignored, leaving
                                    // MullsDefineStandard at its prior value.
                                    try
                                    {
                                        retval.MullsDefineStandard = Convert.ToBoolean(Convert.ToInt32(tempMullsDefineStandard));
                                    }
                                    catch
                                    {
                                    }
                                }

                                // The PK data method decides how questions are filled. The DLL
                                // method queries dimensions, layout questions and system settings;
                                // the generated QA method loads them in one call; any other value
                                // throws before the object is cached.
                                if (ePKDataMethod == PKDataMethods.PKDLLDataMethod)
                                {
                                    retval.Dimensions = GetWindowSetDimensions(retval.WSID);
                                    retval.LayoutQuestions = DataAccessStatic.GetWindowSetLayoutQuestions(retval.WSID, m_eCurrentSchemaVersion, false, m_ProviderType, m_bEnableTranslator, m_oTranslator, pplusConn, m_oAppConfig);

                                    // Don't load the prompt help  here.  It occurs as needed in WindowSet.Visible (?)
                                    retval.SystemSettings = GetWindowSetSystemSettings(WSID);
                                }
                                else if (ePKDataMethod == PKDataMethods.PKGeneratedQAMethod)
                                {
                                    DataAccessStatic.LoadWindowsetPKGeneratedQA(retval, m_oAppConfig);
                                }
                                else
                                {
                                    throw new Exception("ERROR - no DB method? " + ePKDataMethod.ToString());
                                }

                                // Template merging receives GetWindowSet itself as the loader, so
                                // templates are loaded through the same caches and may re-enter
                                // this method on the same thread.
                                DataAccessStatic.MergeWithTemplateWindowSets(pplusConn, false, retval, WSID, m_eCurrentSchemaVersion, GetWindowSet);

                                if (retval.ObjectType == WindowObjectTypes.Windowset)
                                {
                                    // m_oCachedGrilleGroup is passed by ref, so the grille group
                                    // loaded once is shared by later window sets.
                                    retval.GrilleQuestionGroup = DataAccessStaticPublic.GetGrilleQuestionGroupFull(pplusConn, false, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator, ref m_oCachedGrilleGroup);
                                }

                                // The clone is odd, but prevents the initial windowset from being modified
                                m_WindowSetCache.AddData((AWindowset)retval.Clone(), WSID);
                            }
                        }
                    }
                }

                //extract the alt description out from the Windowset object
                if (retval != null && retval.ObjectType == WindowObjectTypes.Windowset)
                {
                    // This runs after caching, so the cached copy keeps the database display name.
                    // Every call re-applies the current alternate description, cache hits
                    // included.
                    var altDispName = DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WSID, new OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
                    if (altDispName != null)
                    {
                        retval.DisplayName = altDispName;
                    }
                    // Product groups use product group dates only when an app config exists and
                    // enables them; a null config counts as off here. This differs from the WID
                    // lookup above.
                    DataAccessStatic.LoadWindowSetProductGroups(retval, (m_oAppConfig != null && m_oAppConfig.UseProductGroupDates), UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, m_gClientID, m_sBizSegmentCode, CentralizedProductFilterRules);
                    // Initialize after the alt description is added, otherwise when called
                    // from LoadWindowSetProductGroups in this class, its called too soon.  This is ok for the time
                    // being since we know the alt description is present before the LoadWindowSetProductGroups
                    // call in this calling routine.
                    try
                    {
                        // InitializeWrap runs only after the alternate description and product
                        // groups are set.
                        retval.InitializeWrap();
                    }
                    catch(Exception ex)
                    {
                        // Exceptions that HandleError accepts are swallowed and the uninitialized
                        // window set is still returned. Others are rethrown with throw, which
                        // keeps the original stack trace.
                        if (PKError.clsPKError.HandleError(ex))
                        {
                            //This happens when the windowset is empty, so we are ignoring it - the net addedge will have to handle the possibility it wasn't initialized
                            //This happens if there are no windows in the windowset.  Ignore it.
                        }
                        else
                        {
                            throw;
                        }
                    }
                }

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                // m_iWSID records the last requested ID even when the result is null.
                m_iWSID = WSID;

                return retval;
            }
        }

        

        /// <summary>
        /// Computed on the first call from the client, user, web context and centralized filter
        /// rules. Once filled, the stored set is returned without querying again.
        /// </summary>
        public HashSet<int> GetFilteredWindowSetIDs()
        {
            if (m_FilteredWindowSetsCache == null)
            {
                m_FilteredWindowSetsCache = DataAccessStatic.GetFilteredWindowsets(new OnDemandConnection(pplusConn), m_ProviderType, oClientInfo, oUser, m_eWebContext, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings, CentralizedProductFilterRules);
            }

            return m_FilteredWindowSetsCache;
        }

        /// <summary>
        /// Returns the BackendName of the Templates row with Type 1 and the given ID. It returns an
        /// empty string when there is no row or the value is null.
        /// </summary>
        public string GetSeriesNameFromID(int seriesID)
        {
            var retval = String.Empty;

            string sql1 = "SELECT BackendName FROM Templates WHERE [Type] = 1 AND ID = " + seriesID;
            using (var command = DBFactory.GetCommand(m_ProviderType, sql1, pplusConn))
            {
                using (var reader = command.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        var dispNameObj = reader["BackendName"];
                        if (dispNameObj != DBNull.Value)
                        {
                            retval = (string)dispNameObj;
                        }
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Binds a window set to this access object's runtime context: user, client info, security
        /// XML, config values, property bag and app config. GetWindowSet calls it on every clone
        /// and fresh instance, so a returned object never carries another session's context.
        /// RemoteMode is always set false here.
        /// </summary>
        private void FillWindowSetProperties(AWindowset windowset)
        {
            windowset.DataAccess = this;
            windowset.LibraryObject = GetLibraryClass();
            windowset.RemoteMode = false;
            windowset.DebugMode = debugmode;
            windowset.ConfigNameValues = cnvList;
            windowset.UserSecurityXML = sSecurityXML;
            windowset.UserObject = oUser;
            windowset.clientInfo = oClientInfo;
            windowset.paradigmPerformanceList = ppl;
            windowset.PropertyBag = m_ahPropertyBag;
            windowset.ParadigmPlusAppConfig = m_oAppConfig;
        }


        /// <summary>
        /// Both token node lookups delegate to DataAccessStatic with an on-demand connection and
        /// this instance's cache settings.
        /// </summary>
        public string GetTokenNodeName(int tokenNodeID)
        {
            return DataAccessStatic.GetTokenNodeName(tokenNodeID, new OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
        }

        public int GetTokenNodeID(string tokenNodeName)
        {
            return DataAccessStatic.GetTokenNodeID(tokenNodeName, new OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
        }

        /// <summary>
        /// Passes an empty business segment, which matches only price rows whose BizSegment is
        /// empty or null.
        /// </summary>
        public float LookupPricingDimInterpolation(string PriceCode, int PriceGroup, float Width, float Height, int priceBook, EdgeInterpolation edgeInterpolation)
        {
            return LookupPricingDimInterpolation(PriceCode, PriceGroup, Width, Height, priceBook, String.Empty, edgeInterpolation);
        }

        /// <summary>
        /// Finds up to four grid rows around the requested size and interpolates their prices. The
        /// rows are the nearest at or above in both width and height, above in width and below in
        /// height, below in width and above in height, and at or below in both. Example: a grid at
        /// widths 20/40 and heights 20/40 priced 100, 140, 160 and 200 gives 150 for 30 by 30.
        /// BIG_DIM is returned when the size is NaN or infinite, or when the size is off the grid.
        /// PriceCode must not be null because Trim is called on it.
        /// </summary>
        public float LookupPricingDimInterpolation(string PriceCode, int PriceGroup, float Width, float Height, int priceBook, string bizSegment, EdgeInterpolation edgeInterpolation)
        {
            // BIG_DIM is returned as the price when no price can be produced, so callers compare
            // against this value rather than receiving an exception.
            const float BIG_DIM = 999999.0f;

            if (Single.IsNaN(Width) || Single.IsNaN(Height) || Single.IsInfinity(Width) || Single.IsInfinity(Height))
            {
                return BIG_DIM;
            }

            // Stays at BIG_DIM whenever an early return in the switch below fires.
            float CALCULATED_PRICE = BIG_DIM;

            bool requestedDimensionsAreOffGrid = false;
            bool requestedDimensionsAreOnGridBorder = false;

            float potentialPrice1, potentialPrice2, potentialPrice3, potentialPrice4;
            potentialPrice1 = potentialPrice2 = potentialPrice3 = potentialPrice4 = BIG_DIM;
            // The bounds start at the float extremes so the first found value always wins the
            // Math.Max or Math.Min. A bound still at float.MaxValue after the queries means no
            // grid row exists on that side.
            float greatestMinWidth = float.MinValue;
            float smallestMaxWidth = float.MaxValue;
            float greatestMinHeight = float.MinValue;
            float smallestMaxHeight = float.MaxValue;

            // Only one row is needed per query. SQL Server gets TOP 1 and SQLite gets LIMIT 1;
            // other providers get neither, and only the first row is read.
            var sqlTemplate = "SELECT ";

            if (m_ProviderType == DataProviderType.SqlServer)
            {
                sqlTemplate += "TOP 1 ";
            }

            // The placeholders take the width and height comparison operators and their sort
            // directions. Sorting by width first means the nearest width is chosen, then the
            // nearest height within it. Ties go to the latest product group start and then the
            // latest effective date. A PriceBook of null or 0 and an empty or null BizSegment
            // match any request.
            sqlTemplate += @" [Price], [Width], [Height]
                                    FROM     [DimPricing]
                                             LEFT OUTER JOIN [ProductGroups] PG
                                             ON       PG.[ID] = [DimPricing].[ProdGroupID]
                                    WHERE    PriceCode        = @PriceCode
                                    AND      [GroupID]        = @PriceGroup
                                    AND      [Width]         {0} @Width
                                    AND      [Height]        {1} @Height
                                    AND
                                             (
                                                      PriceBook IS NULL 
                                             OR       PriceBook = 0
                                             OR       PriceBook = @PriceBook
                                             )
                                    AND
                                             (
                                                      BizSegment       = @BizSegment
                                             OR       BizSegment       = ''
                                             OR       BizSegment IS NULL
                                             )
                                    AND
                                             (
                                                      EffectiveDate      <= @CurrentDate
                                             OR       EffectiveDate IS NULL
                                             )
                                    AND
                                             (
                                                      PG.StartQuoteDate      <= @CurrentDate
                                             OR       PG.StartQuoteDate IS NULL
                                             )
                                    AND
                                             (
                                                      PG.StopQuoteDate      >= @CurrentDate
                                             OR       PG.StopQuoteDate IS NULL
                                             )
                                    ORDER BY [Width] {2},
                                             [Height] {3},
                                             PG.StartQuoteDate DESC,
                                             EffectiveDate DESC";

            if(m_ProviderType == DataProviderType.SQLite)
            {
                sqlTemplate += " LIMIT 1";
            }

            using (var cmd = DBFactory.GetCommand(m_ProviderType))
            {
                cmd.Connection = (System.Data.Common.DbConnection)pplusConn;
                // The first query finds the nearest row at or above both dimensions. It sets
                // potentialPrice4 and the upper width and height bounds; for 30 by 30 on the
                // example grid this is the 40 by 40 row.
                cmd.CommandText = string.Format(sqlTemplate, ">=", ">=", "ASC", "ASC");
                cmd.CommandType = CommandType.Text;


                // A blank or whitespace PriceCode is sent as null, and a comparison with null
                // matches no row, so such a code ends up off the grid.
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceCode", PriceCode.Trim().Length == 0 ? null : PriceCode));
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceGroup", PriceGroup));
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Width", Width));
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Height", Height));
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PriceBook", priceBook));
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@BizSegment", bizSegment));
                // Effective dates and product group quote windows are compared against
                // EffectiveOrCurrentDate, not necessarily today.
                cmd.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@CurrentDate", EffectiveOrCurrentDate));

                using (var reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        potentialPrice4 = Convert.ToSingle(reader["Price"]);
                        greatestMinWidth = Convert.ToSingle(reader["Width"]);
                        greatestMinHeight = Convert.ToSingle(reader["Height"]);
                    }
                    else
                    {
                        // No grid point covers the requested size from above, so the size is
                        // larger than the grid in at least one direction.
                        requestedDimensionsAreOffGrid = true;
                    }
                }

                // The second query finds the nearest row with width at or above and height at or
                // below. It gives potentialPrice1 and the lower height bound; in the example this
                // is 40 by 20 at 140.
                cmd.CommandText = string.Format(sqlTemplate, ">=", "<=", "ASC", "DESC");

                using (var reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        potentialPrice1 = Convert.ToSingle(reader["Price"]);
                        greatestMinWidth = Math.Max(Convert.ToSingle(reader["Width"]), greatestMinWidth);
                        smallestMaxHeight = Math.Min(Convert.ToSingle(reader["Height"]), smallestMaxHeight);
                    }
                }
                // The third query finds the nearest row with width at or below and height at or
                // above. It gives potentialPrice2 and the lower width bound; in the example this
                // is 20 by 40 at 160.
                cmd.CommandText = string.Format(sqlTemplate, "<=", ">=", "DESC", "ASC");

                using (var reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        potentialPrice2 = Convert.ToSingle(reader["Price"]);
                        smallestMaxWidth = Math.Min(Convert.ToSingle(reader["Width"]), smallestMaxWidth);
                        greatestMinHeight = Math.Max(Convert.ToSingle(reader["Height"]), greatestMinHeight);
                    }
                }

                // The fourth query finds the nearest row at or below both dimensions. It gives
                // potentialPrice3; in the example this is 20 by 20 at 100.
                cmd.CommandText = string.Format(sqlTemplate, "<=", "<=", "DESC", "DESC");

                using (var reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        potentialPrice3 = Convert.ToSingle(reader["Price"]);
                        smallestMaxWidth = Math.Min(Convert.ToSingle(reader["Width"]), smallestMaxWidth);
                        smallestMaxHeight = Math.Min(Convert.ToSingle(reader["Height"]), smallestMaxHeight);
                    }
                    else
                    {
                        // No grid point lies at or below both dimensions, so the size is below the
                        // grid's smallest width or height.
                        requestedDimensionsAreOnGridBorder = true;
                    }
                }
            }

            // The edge modes differ only for sizes off or below the grid. Any enum value not
            // listed skips these checks and interpolates with whatever bounds were found.
            switch (edgeInterpolation)
            {
                case EdgeInterpolation.BestPrice:
                    if (requestedDimensionsAreOffGrid)
                    {
                        return CALCULATED_PRICE;
                    }
                    else if (requestedDimensionsAreOnGridBorder)
                    {
                        // A missing lower side is anchored at dimension 0 and price 0. Example at
                        // height 20 exactly: a width of 10 against a first grid width of 20 priced
                        // 100 gives 50.
                        if (smallestMaxWidth == float.MaxValue)
                        {
                            smallestMaxWidth = 0.0f;
                            potentialPrice3 = 0.0f;
                            potentialPrice2 = 0.0f;
                        }
                        if (smallestMaxHeight == float.MaxValue)
                        {
                            smallestMaxHeight = 0.0f;
                            potentialPrice3 = 0.0f;
                            potentialPrice1 = 0.0f;
                        }
                    }
                    break;
                case EdgeInterpolation.InterpolateAndWarn:
                    // Any size off the grid or below it returns BIG_DIM, so only sizes fully
                    // inside the grid are priced.
                    if (requestedDimensionsAreOffGrid || requestedDimensionsAreOnGridBorder)
                    {
                        return CALCULATED_PRICE;
                    }
                    break;
                case EdgeInterpolation.Interpolate:
                    if (requestedDimensionsAreOffGrid)
                    {
                        return CALCULATED_PRICE;
                    }
                    else if (requestedDimensionsAreOnGridBorder)
                    {
                        // A missing lower side is collapsed onto the upper side, making those
                        // bounds equal so the edge price is held constant. In the example above,
                        // width 10 prices at 100 instead of 50.
                        if (smallestMaxWidth == float.MaxValue)
                        {
                            smallestMaxWidth = greatestMinWidth;
                            potentialPrice3 = potentialPrice1;
                            potentialPrice2 = potentialPrice4;
                        }
                        if (smallestMaxHeight == float.MaxValue)
                        {
                            smallestMaxHeight = greatestMinHeight;
                            potentialPrice3 = potentialPrice2;
                            potentialPrice1 = potentialPrice4;
                        }
                    }
                    break;
            }

            //If we only need to interpolate along the width or height
            if (greatestMinWidth == smallestMaxWidth && greatestMinHeight == smallestMaxHeight)
            {
                //If the exact size is available simply use that as the new price...
                CALCULATED_PRICE = potentialPrice4;
            }
                //if the non-manufacturable height of the shape is not the same as the size that we want to price
                //and the non-manufacturable area width is equal to the size we want to price
            else if (greatestMinWidth == smallestMaxWidth)
            {
                // The widths coincide, so only height is interpolated, between potentialPrice3 at
                // the lower height and potentialPrice2 at the upper height.
                CALCULATED_PRICE = CalcInterpolatedPrice(Height, smallestMaxHeight, greatestMinHeight, potentialPrice3, potentialPrice2);
            }
                //if the non-manufacturable width of the shape is not the same as the size that we want to price
                //and the non-manufacturable area height is equal to the size we want to price
            else if (greatestMinHeight == smallestMaxHeight)
            {
                // The heights coincide, so only width is interpolated, between potentialPrice3 at
                // the lower width and potentialPrice1 at the upper width.
                CALCULATED_PRICE = CalcInterpolatedPrice(Width, smallestMaxWidth, greatestMinWidth, potentialPrice3, potentialPrice1);
            }
                //if the non-manufacturable is not the same as the area we want to price
                //we need to interpolate on the x and y to get a price
            else
            {
                // Bilinear step: interpolate along width on the lower height row and on the upper
                // height row, then between the two along height. In the example, 120 and 180 give
                // 150 at height 30.
                var tempPrice1 = CalcInterpolatedPrice(Width, smallestMaxWidth, greatestMinWidth, potentialPrice3, potentialPrice1);
                var tempPrice2 = CalcInterpolatedPrice(Width, smallestMaxWidth, greatestMinWidth, potentialPrice2, potentialPrice4);
                CALCULATED_PRICE = CalcInterpolatedPrice(Height, smallestMaxHeight, greatestMinHeight, tempPrice1, tempPrice2);
            }

            return CALCULATED_PRICE;
        }

        /// <summary>
        /// Returns the value at MyDim on the straight line through (MinDim, MinPrice) and (MaxDim,
        /// MaxPrice), written as MinPrice plus slope times (MyDim minus MinDim). Example: MyDim 30,
        /// MinDim 20, MaxDim 40, MinPrice 100, MaxPrice 140 gives slope 2 and a result of 120. The
        /// callers above reach it only when the two dimensions differ.
        /// </summary>
        private float CalcInterpolatedPrice(float MyDim, float MinDim, float MaxDim, float MinPrice, float MaxPrice)
        {
            return (MinPrice - MaxPrice) / (MinDim - MaxDim) * MyDim + MinPrice - (MinPrice - MaxPrice) / (MinDim - MaxDim) * MinDim;
        }

        /// <summary>
        /// Delegates the price book list to DataAccessStatic, using this instance's connection and
        /// schema version.
        /// </summary>
        public PKPriceBookList GetAllPriceBooks()
        {
            return DataAccessStatic.GetAllPriceBooks(pplusConn, false, m_eCurrentSchemaVersion);
        }
    }
}
