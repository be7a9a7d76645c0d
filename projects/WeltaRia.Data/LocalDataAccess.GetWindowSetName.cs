using System;
using System.Data;
using System.Data.OleDb;
using System.Data.Common;
using System.Data.SQLite;
using System.Collections.Generic;
#if !CP
using System.Runtime.Caching;
using System.Data.SqlServerCe;
#endif
using FENMERO.ParadigmSqlRetry;
using FENMERO.ParadigmSqlRetry.Connections;

using RaptorDB;

using TormeVex;
using TormeVex.TemplateConfigurationStores;
using TormeVex.Bundles;
using ZALDETIA.DataAccessInterface;
using WeltaRia.Data.Cache;
using ZALDETIA.LocalDataAccess;

using ZALDETIA.PKError;
using System.Security.Cryptography;
using ZALDETIA.IStockUnitDataAccess;
using ZALDETIA.TraceTool;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using WeltaRia.DataTools;
using System.Data.Odbc;
using ZALDETIA.IASIClassFactory;

namespace WeltaRia.Data
{
    /// <summary>
    /// Class LocalDataAccess.
    /// Implements the <see cref="WeltaRia.Data.IInternalDataAccess" />
    /// </summary>
    /// <seealso cref="WeltaRia.Data.IInternalDataAccess" />
    public partial class LocalDataAccess : IInternalDataAccess
    {

        /// <summary>
        /// Gets the name of the window set.
        /// </summary>
        /// <param name="WindowSetID">The window set ID.</param>
        /// <returns>System.String.</returns>
        public string GetWindowSetName(int WindowSetID)
        {
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, LocalDataAccess.m_cTracePrefix, "GetWindowSetName");
            	string strAltDisp = DataAccessStatic.GetWindowSetAltDescription(
                    m_gClientID,
                    WindowSetID,
                    new FENMERO.ParadigmSqlRetry.OnDemandConnection(pplusConn),
                    m_eCurrentSchemaVersion,
                    m_ProviderType,
                    m_oCache,
                    m_oCacheSettings
                    );
            	if (strAltDisp != null) return strAltDisp;
            	
                string name = "";
                string sql = "select DISPNAME, Name from windowsets where windowsetID = " + WindowSetID;
                using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                {
                    cmd.CommandType = System.Data.CommandType.Text;
                    using (DbDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            name = dr["DISPNAME"].ToString();
                        }
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return name;
            }
        }

        /// <summary>
        /// Gets the window set.
        /// </summary>
        /// <param name="WSID">The WSID.</param>
        /// <returns>The window set, or null if it was not found.</returns>
        public object GetWindowSet(int WSID)
        {
            return GetWindowSet(WSID, false);
        }

        /// <summary>
        /// Gets the window set.
        /// </summary>
        /// <param name="WSID">The windowset ID.</param>
        /// <param name="checkProductFilters">if set to <c>true</c> check product filters.</param>
        /// <returns>The window set, or null if it was not found.</returns>
        /// <exception cref="System.Exception">ERROR - no DB method? " + ePKDataMethod.ToString()</exception>
        public object GetWindowSet(int WSID, bool checkProductFilters)
        {
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, LocalDataAccess.m_cTracePrefix, "GetWindowSet");
                AWindowset lWindowset = null;

                //Check here for PKCache, construct windowset from PKCache if it's there
                if (checkProductFilters && oClientInfo != null && this.GetFilteredWindowSetIDs().Contains(WSID))
                {
                    string wsName = this.GetWindowSetFullName(WSID);
                    throw new FilteredWindowsetException(string.Format(Strings.WindowSetHidden, wsName, WSID));
                }

                PKCachedData cachedData = DataAccessStatic.GetPKDataCache(this.m_oPKDataCache, this.m_iCurrentBrandID);
                if (!this.CreatingPKCache && cachedData != null && cachedData.WindowSetCacheClass.ContainsKey(WSID))
                {
                    AWindowset lModelInCache = cachedData.WindowSetCacheClass[WSID];
                    lWindowset = lModelInCache.Clone(this);

                    DataAccessStatic.FillWindowSetProperties(lWindowset, this);

                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.AttributeList, WSID.ToString(), true, lModelInCache, m_oAppConfig, this.CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                }
            	else
            	{
                    if (m_WindowSetCache == null)
                        m_WindowSetCache = new ZALDETIACacheGeneric<int, AWindowset>();
                    else
                    {
                        AWindowset cachedWindowset = m_WindowSetCache.GetData(WSID);
                        if (cachedWindowset != null)
                        {
                            lWindowset = cachedWindowset.Clone(this);
                            DataAccessStatic.FillWindowSetProperties(lWindowset, this);
                        }
                    }
                	if (lWindowset == null)
                	{

                    string sql = "select Moniker, DISPNAME, NAME, TreeID, Facing, Stackable, KeepGrowVisible, CenterStack, MullsDefineStandard";
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Ver6)
                    {
                        sql += ", ShapeID, ProductTypeID, SeriesID, ProductConfigurationID, BaseProductTypeID, ObjectTypeID";
                    }
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Ver54)
                    {
                        sql += ", FlankerCallSizeAvailability";
                    }
                    sql += " from windowsets where windowsetid = " + WSID;
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        bool found = false;
                        string monikerName = null;
                        string dispName = null;
                        string name = null;
                        int treeID = -1;
                        object prodConfigID = DBNull.Value;
                        object shapeID = DBNull.Value;
                        object prodTypeID = DBNull.Value;
                        object seriesID = DBNull.Value;
                        object baseProdTypeID = DBNull.Value;
                        object objTypeID = DBNull.Value;
                        FacingTypes facing = FacingTypes.DependsOnAssignment;
                        bool stackable = false;
                        bool expandStackable = false;
                        bool centerStack = false;
                        object mullsDefStdObj = DBNull.Value;
                        FlankerCallSizeAvailability flankerCSA = FlankerCallSizeAvailability.IAQ;
                        using (DbDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                found = true;
                                monikerName = (string)dr["Moniker"];
                                dispName = dr["DISPNAME"].ToString();
                                name = dr["Name"].ToString();
                                treeID = Convert.ToInt32(dr["TreeID"]);
                                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Ver6)
                                {
                                    prodConfigID = dr["ProductConfigurationID"];
                                    shapeID = dr["ShapeID"];
                                    prodTypeID = dr["ProductTypeID"];
                                    seriesID = dr["SeriesID"];
                                    baseProdTypeID = dr["BaseProductTypeID"];
                                    objTypeID = dr["ObjectTypeID"];
                                }
                                facing = (FacingTypes)Convert.ToInt32(dr["Facing"]);
                                stackable = Convert.ToBoolean(Convert.ToInt32(dr["Stackable"]));
                                expandStackable = Convert.ToBoolean(Convert.ToInt32(dr["KeepGrowVisible"]));
                                centerStack = Convert.ToBoolean(Convert.ToInt32(dr["CenterStack"]));
                                mullsDefStdObj = dr["MullsDefineStandard"];

                                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Ver54 && dr["FlankerCallSizeAvailability"] != DBNull.Value)
                                {
                                    flankerCSA = (FlankerCallSizeAvailability)Convert.ToByte(dr["FlankerCallSizeAvailability"]);
                                }
                            }
                        }
                        if (found)
                        {
                            lWindowset = (AWindowset)GetWindowSetClass(WSID, monikerName);

                            #region "Log Miss on the Cache"

                            if (cachedData != null)
                            {
                                //We missed the cache for this PKData
                                //Log the details so we can fix this model
                                DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.AttributeList, WSID.ToString(), false, lWindowset, m_oAppConfig, this.CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                            }

                            #endregion

                            lWindowset.DisplayName = DataAccessStatic.Translate(dispName, TranslationTables.WindowSets, lWindowset.WSID.ToString(), "DispName", m_bEnableTranslator, m_oTranslator);
                            lWindowset.Name = DataAccessStatic.Translate(name, TranslationTables.WindowSets, lWindowset.WSID.ToString(), "Name", m_bEnableTranslator, m_oTranslator);
                            lWindowset.TreeID = treeID;

                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Ver6)
                            {
                                if (prodConfigID != DBNull.Value)
                                {
                                    lWindowset.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(prodConfigID);
                                }
                                if (shapeID != DBNull.Value)
                                {
                                    lWindowset.Shape = (WindowTypes)Convert.ToInt32(shapeID);
                                }
                                if (prodTypeID != DBNull.Value)
                                {
                                    lWindowset.ProductType = (ProductTypes)Convert.ToInt32(prodTypeID);
                                }
                                if (seriesID != DBNull.Value)
                                {
                                    lWindowset.SeriesID = Convert.ToInt32(seriesID);
                                }
                                if (baseProdTypeID != DBNull.Value)
                                {
                                    lWindowset.BaseProductType = (ProductTypes)Convert.ToInt32(baseProdTypeID);
                                }
                                if (objTypeID != DBNull.Value)
                                {
                                    lWindowset.ObjectType = (WindowObjectTypes)Convert.ToInt32(objTypeID);
                                }
                            }
                            lWindowset.Facing = facing;
                            lWindowset.FacingAnsweredBy = facing == FacingTypes.DependsOnAssignment ? AnsweredBy.Sys : AnsweredBy.User;
                            lWindowset.Stackable = stackable;
                            lWindowset.KeepGrowVisible = expandStackable;
                            lWindowset.AllowCenterStack = centerStack;
                            lWindowset.FlankerCallSizeAvailability = flankerCSA;

                            if (lWindowset.ObjectType == WindowObjectTypes.Default)
                            {
                                DataAccessStatic.SetWindowsetParentTreeInfo(lWindowset, m_ProviderType, m_eCurrentSchemaVersion, pplusConn);

                                //COMMENTS: Get all the departments of this windowset
                                lWindowset.Standards = (StandardList)GetAllWindowSetStandards(WSID, null);

                                //Special case:
                                //5.0 data structures create Context Standards for Stackable models
                                //which aren't related to a particular model under the stack. Therefore
                                //if all the standards are not configured, expand stackable should be
                                //visible.
                                if (lWindowset.Stackable)
                                {
                                    lWindowset.Stackable = GetWindowSetInclusionCount(WSID) != 0;
                                }
                            }

                            if ((m_oAppConfig != null && (!m_oAppConfig.UseProductGroupDates)) || m_eCurrentSchemaVersion < DBSchemaVersions.Ver4 || lWindowset.ObjectType != WindowObjectTypes.Default)
                            {
                                sql = "select WID from WindowsToWindowSets where WSID = " + WSID;
                                using (DbCommand widCmd = DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                                {
                                    object widObj = widCmd.ExecuteScalar();
                                    if (widObj != DBNull.Value && widObj != null)
                                    {
                                        lWindowset.AssociatedWID = Convert.ToInt32(widObj);
                                    }
                                }
                            }
                            if (mullsDefStdObj != DBNull.Value)
                            {
                                try
                                {
                                    lWindowset.MullsDefineStandard = Convert.ToBoolean(Convert.ToInt32(mullsDefStdObj));
                                }
                                catch { }
                            }

                            if (ePKDataMethod == PKDataMethods.Web)
                            {
                                lWindowset.Dimensions = GetWindowSetDimensions(lWindowset.WSID);
                                lWindowset.LayoutQuestions = DataAccessStatic.GetWindowSetLayoutQuestions(lWindowset.WSID, m_eCurrentSchemaVersion, false, m_ProviderType, m_bEnableTranslator, m_oTranslator, pplusConn, m_oAppConfig);
                                lWindowset.SystemSettings = GetWindowSetSystemSettings(WSID);
                            }
                            else if (ePKDataMethod == PKDataMethods.PK)
                            {
                                DataAccessStatic.LoadWindowsetPKGeneratedQA(lWindowset, m_oAppConfig);
                            }
                            else
                            {
                                throw new Exception("ERROR - no DB method? " + ePKDataMethod.ToString());
                            }

                            DataAccessStatic.MergeWithTemplateWindowSets(pplusConn, false, lWindowset, WSID, m_eCurrentSchemaVersion, this.GetWindowSet);

                            if (lWindowset.ObjectType == WindowObjectTypes.Default)
                            {
                                lWindowset.GrilleQuestionGroup = DataAccessStatic.GetGrilleQuestionGroupFull(pplusConn, false, this.m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator, ref this.m_oCachedGrilleGroup);
                            }

                            m_WindowSetCache.AddData((WeltaRia.AWindowset)lWindowset.Clone(), WSID);
                            }
                        }
                    }
                        }

                if (lWindowset != null && lWindowset.ObjectType == WindowObjectTypes.Default)
                {
                    string strAltDisp = DataAccessStatic.GetWindowSetAltDescription(
                        m_gClientID,
                        WSID,
                        new FENMERO.ParadigmSqlRetry.OnDemandConnection(pplusConn),
                        m_eCurrentSchemaVersion,
                        m_ProviderType,
                        m_oCache,
                        m_oCacheSettings
                        );
                    if (strAltDisp != null) lWindowset.DisplayName = strAltDisp;

                    //we have lWindowset, load up its product groups too
                    bool useProductGroupDates = this.m_oAppConfig != null && this.m_oAppConfig.UseProductGroupDates;
                    DataAccessStatic.LoadWindowSetProductGroups(lWindowset, useProductGroupDates, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, ProductGroups, this.m_gClientID, this.m_sBizSegmentCode, this.CentralizedProductFilterRules);

                    try
                    {
                        lWindowset.InitializeWrap();
                    }
                    catch (Exception ex)
                    {
                        //work around for old library crashing
                        if (!PKError.clsPKError.HandleError(ex))
                            throw;
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                this.m_iWSID = WSID;
                return lWindowset;
            }
        }

        /// <summary>
        /// Gets the filtered window set I ds.
        /// </summary>
        /// <returns>HashSet&lt;System.Int32&gt;.</returns>
        public HashSet<int> GetFilteredWindowSetIDs()
        {
            if (this.m_FilteredWindowSetsCache == null)
            {
                this.m_FilteredWindowSetsCache = DataAccessStatic.GetFilteredWindowsets(
                    new FENMERO.ParadigmSqlRetry.OnDemandConnection(pplusConn),
                    this.m_ProviderType,
                    this.oClientInfo,
                    this.oUser,
                    this.m_eWebContext,
                    this.m_eCurrentSchemaVersion,
                    this.m_oCache,
                    this.m_oCacheSettings,
                    this.CentralizedProductFilterRules
                    );
            }
            return this.m_FilteredWindowSetsCache;
        }


        /// <summary>
        /// Gets the name of the series from ID.
        /// </summary>
        /// <param name="seriesID">The series ID.</param>
        /// <returns>System.String.</returns>
        public string GetSeriesNameFromID(int seriesID)
        {
            string res = string.Empty;
            string sql = "SELECT BackendName FROM Templates WHERE [Type] = 1 AND ID = " + seriesID;

            using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        object o = dr["BackendName"];
                        if (o != DBNull.Value) res = (string)o;
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Gets the name of the token node.
        /// </summary>
        /// <param name="tokenNodeID">The token node ID.</param>
        /// <returns>System.String.</returns>
        public string GetTokenNodeName(int tokenNodeID)
        {
            return DataAccessStatic.GetTokenNodeName(tokenNodeID, new FENMERO.ParadigmSqlRetry.OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
        }

        /// <summary>
        /// Gets the token node ID.
        /// </summary>
        /// <param name="tokenNodeName">Name of the token node.</param>
        /// <returns>System.Int32.</returns>
        public int GetTokenNodeID(string tokenNodeName)
        {
            return DataAccessStatic.GetTokenNodeID(tokenNodeName, new FENMERO.ParadigmSqlRetry.OnDemandConnection(pplusConn), m_eCurrentSchemaVersion, m_ProviderType, m_oCache, m_oCacheSettings);
        }


        /// <summary>
        /// Retrieves an interpolated value from the dimensional pricing map (DimPricing).
        /// </summary>
        /// <param name="PriceCode">The PriceCode searched in the dimensional map.</param>
        /// <param name="PriceGroup">The PriceGroup searched in the dimensional map.</param>
        /// <param name="Width">The Width used to calculate the interpolation.</param>
        /// <param name="Height">The Height used to calculate the interpolation.</param>
        /// <param name="priceBook">The priceBook (market segment), by default zero.</param>
        /// <param name="edgeInterpolation">When dimensions are outside of the regions contained in the pricing map, this parameter determines the action taken.</param>
        /// <returns>If the price is found, it will be returned; in the event a price cannot be found, 999999 will be returned.</returns>
        public float LookupPricingDimInterpolation(string PriceCode, int PriceGroup, float Width, float Height, int priceBook, EdgeInterpolation edgeInterpolation)
        {
            return this.LookupPricingDimInterpolation(PriceCode, PriceGroup, Width, Height, priceBook, string.Empty, edgeInterpolation);

        }

        /// <summary>
        /// Retrieves an interpolated value from the dimensional pricing map (DimPricing).
        /// </summary>
        /// <remarks>
        /// The prices found at the corners around the given dimensions are interpolated,
        /// first along the width and then along the height.
        /// </remarks>
        /// <param name="PriceCode">The PriceCode searched in the dimensional map.</param>
        /// <param name="PriceGroup">The PriceGroup searched in the dimensional map.</param>
        /// <param name="Width">The Width used to calculate the interpolation.</param>
        /// <param name="Height">The Height used to calculate the interpolation.</param>
        /// <param name="priceBook">The priceBook (market segment), by default zero.</param>
        /// <param name="bizSegment">The business segment, by default empty.</param>
        /// <param name="edgeInterpolation">If the dimensions provided fall outside of the price map defined by the pricing code, this parameter determines the action taken.</param>
        /// <returns>If the price is found, it will be returned; in the event a price cannot be found, 999999 will be returned.</returns>
        public float LookupPricingDimInterpolation(string PriceCode, int PriceGroup, float Width, float Height, int priceBook, string bizSegment, EdgeInterpolation edgeInterpolation)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
                return 999999f;

            float myPrice = 999999f;

            bool maxMissing = false, zeroMissing = false;
            float minMinPrice = 999999f,
                  maxMinPrice = 999999f,
                  minMaxPrice = 999999f,
                  maxMaxPrice = 999999f;

            float minMinWidth = float.MinValue,
                  maxMinWidth = float.MaxValue;

            float minMinHeight = float.MinValue,
                  maxMinHeight = float.MaxValue;

            #region "SQL"

            string sql = "SELECT ";
            if (this.m_ProviderType == DataProviderType.SQLServer)
            {
                sql = sql + "TOP 1 ";
            }
            sql = sql + @" [Price], [Width], [Height]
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
            #endregion

            if (this.m_ProviderType == DataProviderType.OleDB)
            {
                sql += " LIMIT 1";
            }

            using (IDbCommand cmd = DBFactory.GetCommand(m_ProviderType))
            {
                cmd.Connection = this.pplusConn;
                cmd.CommandText = string.Format(sql, ">=", ">=", "ASC", "ASC");
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@PriceCode", PriceCode.Trim().Length == 0 ? null : SafeString(PriceCode)));
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@PriceGroup", PriceGroup));
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@Width", Width));
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@Height", Height));
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@PriceBook", priceBook));
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@BizSegment", bizSegment));
                cmd.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@CurrentDate", EffectiveOrCurrentDate));
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        minMinPrice = Convert.ToSingle(dr["Price"]);
                        minMinWidth = Convert.ToSingle(dr["Width"]);
                        minMinHeight = Convert.ToSingle(dr["Height"]);
                    }
                    else
                    {
                        zeroMissing = true; //We need this row!
                    }
                }

                // Find min_max
                cmd.CommandText = string.Format(sql, ">=", "<=", "ASC", "DESC");
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        maxMinPrice = Convert.ToSingle(dr["Price"]);
                        minMinWidth = Math.Max(Convert.ToSingle(dr["Width"]), minMinWidth);
                        maxMinHeight = Math.Min(Convert.ToSingle(dr["Height"]), maxMinHeight);
                    }
                }

                // Find max_min
                cmd.CommandText = string.Format(sql, "<=", ">=", "DESC", "ASC");
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        minMaxPrice = Convert.ToSingle(dr["Price"]);
                        maxMinWidth = Math.Min(Convert.ToSingle(dr["Width"]), maxMinWidth);
                        minMinHeight = Math.Max(Convert.ToSingle(dr["Height"]), minMinHeight);
                    }
                }

                // Find max_max
                cmd.CommandText = string.Format(sql, "<=", "<=", "DESC", "DESC");
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        maxMaxPrice = Convert.ToSingle(dr["Price"]);
                        maxMinWidth = Math.Min(Convert.ToSingle(dr["Width"]), maxMinWidth);
                        maxMinHeight = Math.Min(Convert.ToSingle(dr["Height"]), maxMinHeight);
                    }
                    else
                    {
                        maxMissing = true;
                    }
                }
            } //End Using SQLCommand

            switch (edgeInterpolation)
            {
                case EdgeInterpolation.StrictOverflowHandle_eg_NullOnEdgeClump:
                    if (zeroMissing) //Force at least an edge
                        return myPrice;
                    if (maxMissing)
                    {
                        //We have an overflow - let's try to make it nice
                        if (maxMinWidth == float.MaxValue)
                        {
                            maxMinWidth = 0.0f;
                            maxMaxPrice = 0.0f;
                            minMaxPrice = 0.0f;
                        }
                        if (maxMinHeight == float.MaxValue)
                        {
                            maxMinHeight = 0.0f;
                            maxMaxPrice = 0.0f;
                            maxMinPrice = 0.0f;
                        }
                    }
                    break;
                case EdgeInterpolation.NullOnEdgeClump:
                    if (zeroMissing || maxMissing)
                        return myPrice;
                    break;
                case EdgeInterpolation.DefaultToEdgeSegment:
                    if (zeroMissing) //If we don't have the min prices, we are done
                        return myPrice;
                    //If only min prices, it's a new-style line
                    if (maxMissing)
                    {
                        //Fake in some more hidden prices
                        if (maxMinWidth == float.MaxValue)
                        {
                            maxMinWidth = minMinWidth;
                            maxMaxPrice = maxMinPrice;
                            minMaxPrice = minMinPrice;
                        }
                        if (maxMinHeight == float.MaxValue)
                        {
                            maxMinHeight = minMinHeight;
                            maxMaxPrice = minMaxPrice;
                            maxMinPrice = minMinPrice;
                        }
                    }
                    break;
            }

            if ((minMinWidth == maxMinWidth) && (minMinHeight == maxMinHeight))
            {
                //Only one price to interpolate, the price that is exactly in the dimensional table.
                myPrice = minMinPrice;
            }
            else
                if (minMinWidth == maxMinWidth)
                {
                    myPrice = CalcInterpolatedPrice(Height, maxMinHeight, minMinHeight, maxMaxPrice, minMaxPrice);
                }
                else
                    if (minMinHeight == maxMinHeight)
                    {
                        myPrice = CalcInterpolatedPrice(Width, maxMinWidth, minMinWidth, maxMaxPrice, maxMinPrice);
                    }
                    else //Interpolate in both directions, the regular case
                    {
                        float minPrice = CalcInterpolatedPrice(Width, maxMinWidth, minMinWidth, maxMaxPrice, maxMinPrice);
                        float maxPrice = CalcInterpolatedPrice(Width, maxMinWidth, minMinWidth, minMaxPrice, minMinPrice);
                        myPrice = CalcInterpolatedPrice(Height, maxMinHeight, minMinHeight, minPrice, maxPrice);
                    }

            return myPrice;
        }

        /// <summary>
        /// Calculates the interpolated price.
        /// </summary>
        /// <param name="MyDim">My dim.</param>
        /// <param name="MinDim">Minimum dim.</param>
        /// <param name="MaxDim">Maximum dim.</param>
        /// <param name="MinPrice">Minimum price.</param>
        /// <param name="MaxPrice">Maximum price.</param>
        /// <returns>System.Single.</returns>
        private float CalcInterpolatedPrice(float MyDim, float MinDim, float MaxDim, float MinPrice, float MaxPrice)
        {
            return ((MinPrice - MaxPrice) / (MinDim - MaxDim)) * MyDim + MinPrice - ((MinPrice - MaxPrice) / (MinDim - MaxDim)) * MinDim;
        }




        /// <summary>
        /// Gets all price books.
        /// </summary>
        /// <returns>PKPriceBookList.</returns>
        public PKPriceBookList GetAllPriceBooks()
        {
            return DataAccessStatic.GetAllPriceBooks(pplusConn, false, this.m_eCurrentSchemaVersion);
        }

        private void InitRaptorDB(bool twoAttrKey)
        {
            DataAccessStatic.InitRaptorDB(twoAttrKey, this.m_oLocker, this.m_bUseRaptorDB, this.m_iPKVersion, this.m_oPKDLLList, this.m_iCurrentBrandID, this.m_lBrands, this.m_sConfiguratorPath, ref this.m_eRaptorAttributeSchemaVersion, ref this.m_bLookedUpRaptorTwoKeyDBInfo, ref this.m_oAttributeTableTwoAttrKey, ref this.m_bLookedUpRaptorThreeKeyDBInfo, ref this.m_oAttributeTableThreeAttrKey);
        }

        /// <summary>
        /// Lookups the pricing non dim.
        /// </summary>
        /// <param name="PriceCode">The price code.</param>
        /// <param name="PriceGroup">The price group.</param>
        /// <param name="priceBook">The price book.</param>
        /// <param name="bizSegment">The biz segment.</param>
        /// <returns>System.Single.</returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook, string bizSegment)
        {
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, LocalDataAccess.m_cTracePrefix, "LookupPricingNonDim");
                float output = DataAccessStatic.LookupPricingNonDim(this.pplusConn, false, this.m_ProviderType, this.m_eCurrentSchemaVersion, PriceCode, PriceGroup, priceBook, bizSegment, this.EffectiveOrCurrentDate);
            	DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return output;
            }
        }

        /// <summary>
        /// Lookups the pricing non dim.
        /// </summary>
        /// <param name="PriceCode">The price code.</param>
        /// <param name="PriceGroup">The price group.</param>
        /// <param name="priceBook">The price book.</param>
        /// <returns>System.Single.</returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup, int priceBook)
        {
            return this.LookupPricingNonDim(PriceCode, PriceGroup, priceBook, string.Empty);
        }

        /// <summary>
        /// Lookups the pricing non dim.
        /// </summary>
        /// <param name="PriceCode">The price code.</param>
        /// <param name="PriceGroup">The price group.</param>
        /// <returns>System.Single.</returns>
        public float LookupPricingNonDim(string PriceCode, string PriceGroup)
        {
            return this.LookupPricingNonDim(PriceCode, PriceGroup, 0);
        }

        /// <summary>
        /// Gets the best fit from the out of the dimensional pricing table.
        /// </summary>
        /// <remarks>
        /// <para>The following algorithm is employed to arrive at a best fit for pricing:</para>
        /// <para>
        /// <list type="number">
        ///     <item>Try to find a price for the exact objectType/dimension combination that was specified.</item>
        ///     <item>Try to find a price for the specified dimensions in a more vague price lookup.</item>
        ///     <item>Try to calculate the best fit based upon the known dimensions in the table.</item>
        /// </list>
        /// </para>        
        /// </remarks>
        /// <param name="PriceCode">Pricecode to search dimensions of.</param>
        /// <param name="PriceGroup">Price group to search dimensions from.</param>
        /// <param name="Width">Dimension: Width of window</param>
        /// <param name="Height">Dimension: Height of window</param>
        /// <param name="ReturnCode">Pricing return code to provide information in the event that pricing is not available.</param>
        /// <returns>The price, or 999999 if no price was found.</returns>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            if (float.IsNaN(Width) || float.IsNaN(Height) || float.IsInfinity(Width) || float.IsInfinity(Height))
            {
                ReturnCode = PricingReturnCodes.EstINVALID;
                return 999999f;
            }
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, LocalDataAccess.m_cTracePrefix, "LookupPricingDimBestFit");
            ReturnCode = PricingReturnCodes.EstINVALID;
            float? result = this.LookupPricingDimSingle(PriceCode, PriceGroup, Width, Height,
                PricingReturnCodes.ESTExact, priceBook, bizSegment, false, ref ReturnCode);
            if (result == null)
                result = this.LookupPricingDimSingle(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ESTRange,
                    priceBook, bizSegment, false, ref ReturnCode);
            if (result == null)
            {
                if (m_bNewDimPricingTable)
                    result = this.LookupPricingDimBestFitMatch(PriceCode, PriceGroup, Width, Height, Width + Height, priceBook, bizSegment, ref ReturnCode);
                else
                    result = this.LookupPricingDimBestFitOldWay(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            if (result == null)
                return 999999f;
            return (float)result;
        }

        /// <summary>
        /// Gets the best fit from the out of the dimensional pricing table.
        /// </summary>
        /// <remarks>
        /// <para>The following algorithm is employed to arrive at a best fit for pricing:</para>
        /// <para>
        /// <list type="number">
        ///     <item>Try to find a price for the exact objectType/dimension combination that was specified.</item>
        ///     <item>Try to find a price for the specified dimensions in a more vague price lookup.</item>
        ///     <item>Try to calculate the best fit based upon the known dimensions in the table.</item>
        /// </list>
        /// </para>        
        /// </remarks>
        /// <param name="PriceCode">Pricecode to search dimensions of.</param>
        /// <param name="PriceGroup">Price group to search dimensions from.</param>
        /// <param name="Width">Dimension: Width of window</param>
        /// <param name="Height">Dimension: Height of window</param>
        /// <param name="ReturnCode">Pricing return code to provide information in the event that pricing is not available.</param>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return this.LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook, string.Empty);
        }

        /// <summary>
        /// Gets the best fit from the out of the dimensional pricing table.
        /// </summary>
        /// <remarks>
        /// <para>The following algorithm is employed to arrive at a best fit for pricing:</para>
        /// <para>
        /// <list type="number">
        ///     <item>Try to find a price for the exact objectType/dimension combination that was specified.</item>
        ///     <item>Try to find a price for the specified dimensions in a more vague price lookup.</item>
        ///     <item>Try to calculate the best fit based upon the known dimensions in the table.</item>
        /// </list>
        /// </para>        
        /// </remarks>
        /// <param name="PriceCode">Pricecode to search dimensions of.</param>
        /// <param name="PriceGroup">Price group to search dimensions from.</param>
        /// <param name="Width">Dimension: Width of window</param>
        /// <param name="Height">Dimension: Height of window</param>
        /// <param name="ReturnCode">Pricing return code to provide information in the event that pricing is not available.</param>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, float Width, float Height, ref PricingReturnCodes ReturnCode)
        {
            return this.LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, 0);
        }

        /// <summary>
        /// Gets the best fit from the out of the dimensional pricing table.
        /// </summary>
        /// <remarks>
        /// <para>The following algorithm is employed to arrive at a best fit for pricing:</para>
        /// <para>
        /// <list type="number">
        ///     <item>Try to find a price for the exact objectType/dimension combination that was specified.</item>
        ///     <item>Try to find a price for the specified dimensions in a more vague price lookup.</item>
        ///     <item>Try to calculate the best fit based upon the known dimensions in the table.</item>
        /// </list>
        /// </para>     
        /// </remarks>
        /// <param name="PriceCode">Pricecode to search dimensions of.</param>
        /// <param name="PriceGroup">Price group to search dimensions from.</param>
        /// <param name="Width">Dimension: Width of window as a string.</param>
        /// <param name="Height">Dimension: Height of window as a string.</param>
        /// <param name="ReturnCode">Pricing return code to provide information in the event that pricing is not available.</param>
        /// <returns>The price, or 999999 if no price was found.</returns>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook, string bizSegment)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, LocalDataAccess.m_cTracePrefix, "LookupPricingDimBestFit");
            ReturnCode = PricingReturnCodes.EstINVALID;
            float? result = this.LookupPricingDimSingle(PriceCode, PriceGroup, Width, Height,
                PricingReturnCodes.ESTExact, priceBook, bizSegment, false, ref ReturnCode);
            if (result == null)
            {
                result = this.LookupPricingDimSingle(PriceCode, PriceGroup, Width, Height, PricingReturnCodes.ESTRange,
                    priceBook, bizSegment, false, ref ReturnCode);
            }
            if (result == null)
            {
                if (m_bNewDimPricingTable)
                {
                    result = this.LookupPricingDimBestFitMatch(PriceCode, PriceGroup, Width, Height,
                        float.Parse(Width) + float.Parse(Height), priceBook, bizSegment, ref ReturnCode);

                }
                else
                {
                    result = this.LookupPricingDimBestFitOldWay(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook);
                }
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            if (result == null)
                return 999999f;
            return (float)result;
        }

        /// <summary>
        /// Gets the best fit from the out of the dimensional pricing table.
        /// </summary>
        /// <remarks>
        /// <para>The following algorithm is employed to arrive at a best fit for pricing:</para>
        /// <para>
        /// <list type="number">
        ///     <item>Try to find a price for the exact objectType/dimension combination that was specified.</item>
        ///     <item>Try to find a price for the specified dimensions in a more vague price lookup.</item>
        ///     <item>Try to calculate the best fit based upon the known dimensions in the table.</item>
        /// </list>
        /// </para>     
        /// </remarks>
        /// <param name="PriceCode">Pricecode to search dimensions of.</param>
        /// <param name="PriceGroup">Price group to search dimensions from.</param>
        /// <param name="Width">Dimension: Width of window as a string.</param>
        /// <param name="Height">Dimension: Height of window as a string.</param>
        /// <param name="ReturnCode">Pricing return code to provide information in the event that pricing is not available.</param>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode, int priceBook)
        {
            return this.LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, priceBook, string.Empty);
        }

        /// <summary>
        /// Gets the best fit from the out of the dimensional pricing table.
        /// </summary>
        /// <remarks>
        /// <para>The following algorithm is employed to arrive at a best fit for pricing:</para>
        /// <para>
        /// <list type="number">
        ///     <item>Try to find a price for the exact objectType/dimension combination that was specified.</item>
        ///     <item>Try to find a price for the specified dimensions in a more vague price lookup.</item>
        ///     <item>Try to calculate the best fit based upon the known dimensions in the table.</item>
        /// </list>
        /// </para>     
        /// </remarks>
        /// <param name="PriceCode">Pricecode to search dimensions of.</param>
        /// <param name="PriceGroup">Price group to search dimensions from.</param>
        /// <param name="Width">Dimension: Width of window as a string.</param>
        /// <param name="Height">Dimension: Height of window as a string.</param>
        /// <param name="ReturnCode">Pricing return code to provide information in the event that pricing is not available.</param>
        public float LookupPricingDimBestFit(string PriceCode, string PriceGroup, string Width, string Height, ref PricingReturnCodes ReturnCode)
        {
            return this.LookupPricingDimBestFit(PriceCode, PriceGroup, Width, Height, ref ReturnCode, 0);
        }
    }
}
