/*
 * Loads attribute values and grille application and grille pattern objects for the data-access
 * layer, using a per-brand product-knowledge cache before falling back to SQL queries or an
 * embedded resource. GetPKDataCache picks the current brand's cache entry, and both grille loaders
 * use it to decide between cloning a cached object and building a new one. After either path, each
 * loader resolves the object's filter type from product-group and CPFR rules and attaches its
 * questions. On a miss it may store a clone in the brand cache and trigger least-recently-used
 * eviction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.FENMERODataStructures;
using TormeVex.CentralizedProductFiltering;
using TormeVex.WorkQueue;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data;
using WeltaRia.Data.Cache;
using System.Xml.Serialization;
using System.IO;
using FENMERO.ParadigmSqlRetry;
using FENMERO.SQLExecution;
using ZALDETIA.LocalDataAccess.CachedObjects;

namespace WeltaRia.Data
{
	/// <summary>
	/// Contains static methods used in <see cref="DataAccess"/>, but doesn't reference objects inside specific implementations.
	/// </summary>
	internal static partial class DataAccessStatic
	{
		/// <summary>
		/// Looks up attributes for a product object (color,size) by groupID and attribute names 1&2.
		/// </summary>
		internal static IDictionary<string, string> LookupAttributesByAttr1And2(
			string attr1, string attr2, int groupID, System.Data.IDbConnection connection,
			DBSchemaVersions schemaVersion, DateTime effectiveDate,
			FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			IDictionary<string, string> ret = new Dictionary<string, string>();

			// The table format decides three things below: the table name, whether the attribute
			// parameters are Unicode or ANSI, and whether the effective-date filter applies.
			AttributesTableFormat tableFormat = GetAttributeTableFormat(connection, AttributesTableType.Normal,
				groupID, schemaVersion, cache, cacheSettings);

			using (System.Data.IDbCommand cmd = connection.CreateCommand())
			{
				cmd.CommandType = System.Data.CommandType.Text;
				string cmdText = @"SELECT Attr3,AttrValue FROM {0} WHERE GroupID = @GroupID AND Attr1 = @Attr1 AND Attr2 = @Attr2";
				// Only the Standard format on Schema002 or later gets the date filter and
				// ordering. The Nationalization table is never date-filtered, whatever the schema.
				if (schemaVersion >= DBSchemaVersions.Schema002 && tableFormat == AttributesTableFormat.Standard)
				{
					//Added in EffectiveDate filter and caret params.
					//Attribute value becomes only based on effective date.
					cmdText += " AND (EffectiveDate <= @EffectiveDate OR EffectiveDate is null) ORDER BY EffectiveDate DESC";
				}
				// The {0} placeholder is filled only after the optional date clause is appended,
				// so the format call covers the whole statement.
				if (tableFormat == AttributesTableFormat.Nationalization)
					cmdText = string.Format(cmdText, @"AttributesN");
				else
					cmdText = string.Format(cmdText, @"Attributes");
				cmd.CommandText = cmdText;
				DBFactory.AddParameterInt32(cmd, @"@GroupID", groupID);
				// Null attribute names become empty strings, so the query compares against ''
				// rather than passing a DBNull. Both parameters are sized at 254 characters.
				if (tableFormat == AttributesTableFormat.Nationalization)
				{
					DBFactory.AddParameterUnicodeString(cmd, @"@Attr1", attr1 ?? string.Empty, 254, false);
					DBFactory.AddParameterUnicodeString(cmd, @"@Attr2", attr2 ?? string.Empty, 254, false);
				}
				else
				{
					DBFactory.AddParameterAnsiString(cmd, @"@Attr1", attr1 ?? string.Empty, 254, false);
					DBFactory.AddParameterAnsiString(cmd, @"@Attr2", attr2 ?? string.Empty, 254, false);
					// The date parameter is added for every non-Nationalization format on
					// Schema002 or later, even though the filter clause above is appended only for
					// the Standard format.
					if (schemaVersion >= DBSchemaVersions.Schema002)
						DBFactory.AddParameterDate(cmd, @"@EffectiveDate", effectiveDate);
				}

				using (System.Data.IDataReader dr = cmd.ExecuteReader())
				{
					while (dr.Read())
					{
						object attribute3 = dr[0];
						object value = dr[1];

						// Rows where either Attr3 or the value is null are skipped entirely, so
						// such an Attr3 is absent from the result unless a later row supplies it.
						if(attribute3 != System.DBNull.Value && value != System.DBNull.Value)
						{
							string attribute3STR = attribute3.ToString();

							/*It is okay not to use force setting here because we are iterating
							 * and any values at this level are attribute3 values. For all of 
							 * the possible attribute3 values we set the ret value to be the FIRST
							 */
							if (!ret.ContainsKey(attribute3STR))
							{
								// First row wins per Attr3. With the descending date order this
								// keeps the newest value that is not later than effectiveDate.
								// Example: "Red" rows effective on day 5 and day 10, looked up for
								// day 7: the day-10 row is filtered out, so the day-5 value is
								// kept.
								ret[attribute3STR] = value.ToString();
							}
						}
					}
				}
			}

			return ret;
		}

		/// <summary>
		/// Returns null when the cache itself is null or holds no entry for the brand, so callers
		/// treat null as "no caching for this brand".
		/// </summary>
		internal static PKCachedData GetPKDataCache(PKDataCache PKDataCache, int CurrentBrandID)
		{
			PKCachedData pkCachedDataRet = null;
			if ((PKDataCache != null)
				&& (((PKDataCache.BrandCache)).ContainsKey(CurrentBrandID)))
			{
				pkCachedDataRet = (PKCachedData)((PKDataCache.BrandCache))[CurrentBrandID];
			}
			return pkCachedDataRet;
		}

		/// <summary>
		/// Returns null when no GrilleApp row matches GAI. On a cache hit it returns a clone of the
		/// cached object. On a miss it builds from the database, then fills questions from the DB
		/// or an embedded resource and may cache a clone. The filter type is recomputed on every
		/// call in both cases.
		/// </summary>
		internal static AGrilleApp GetGrilleApp(int GAI, int WID, int WSID, IInternalDataAccess DataAccess, FENMERO.ParadigmSqlRetry.OnDemandConnection OnDemandConnection)
		{
			#region Locals
			PKDataCache Cache = DataAccess.PKDataCacheTyped;
			AGrilleApp GrilleAppRet = null;
			// The product-group key exists only when product-group dates are enabled. The non-CPFR
			// filter flags below also require that setting, so their SetData calls have a key.
			bool useProductGroupDates = ((DataAccess.ParadigmPlusAppConfig != null) && (DataAccess.ParadigmPlusAppConfig.UseProductGroupDates));
			ProductGroupKey ProductGroupKey = useProductGroupDates ? new ProductGroupKey() : null;
			bool UseFilterTypeForGrillApp = useProductGroupDates && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleApp, DataAccess.UsedProductGroupObjectFilterTypes);
			bool UseFilterTypeForGlobalGrillApp = useProductGroupDates && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GlobalGrilleApp, DataAccess.UsedProductGroupObjectFilterTypes);
			// The four CPFR flags each need a non-empty rule set and the matching flag in its
			// UsedFilterTypes. Any one of them triggers building the rules hash.
			bool UseCPFRForGrillApp = ((DataAccess.CPFRs != null) && (DataAccess.CPFRs.Count > 0) && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFRGrilleApp, DataAccess.CPFRs.UsedFilterTypes));
			bool UseCPFRForGrillAppDepth = ((DataAccess.CPFRs != null) && (DataAccess.CPFRs.Count > 0) && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrillePatternDepth, DataAccess.CPFRs.UsedFilterTypes));
			bool UseCPFRForGrillAppCenter = ((DataAccess.CPFRs != null) && (DataAccess.CPFRs.Count > 0) && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFRGrilleAppCenter, DataAccess.CPFRs.UsedFilterTypes));
			bool UseCPFRForGrillAppLights = ((DataAccess.CPFRs != null) && (DataAccess.CPFRs.Count > 0) && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleApplightsCenter, DataAccess.CPFRs.UsedFilterTypes));
			if (UseCPFRForGrillApp || UseCPFRForGrillAppDepth || UseCPFRForGrillAppCenter || UseCPFRForGrillAppLights)
			{
				// ProductGroupKey is passed by ref, so this call may replace the key, including
				// the null one created when product-group dates are off.
				BuildProductFilterRulesHash(DataAccess.CPFRs, ref ProductGroupKey);
			}

			bool WasAlreadyInCache = false;
			PKCachedData pkCachedData = GetPKDataCache(Cache, DataAccess.CurrentBrandID);

			#endregion

			// While the PK cache is being created, the cache is neither read here nor written
			// below. Every call then goes to the database or resource.
			if (!DataAccess.CreatingPKCache && pkCachedData != null)
			{
				WasAlreadyInCache = ((pkCachedData.GrilleAppCacheClass)).ContainsClass(GAI);
			}

			if (WasAlreadyInCache)	//Check cache before loading from the DB
			{
				//retrieve from cache
				GrilleAppRet = (AGrilleApp)pkCachedData.GrilleAppCacheClass[GAI].GrilleApp.Clone(DataAccess);

				// The hit counter changes only here. The miss counter is updated in the save
				// block, and only when caching applies.
				Cache.GrilleAppHits++;

				// Stamps the entry with the cache's current MRU number, which the
				// least-recently-used eviction step can then compare across entries.
				pkCachedData.GrilleAppCacheClass[GAI].MRUNumber = Cache.CurrentGrilleAppMRUNumber;

				LogPKCacheHitOrMiss(PKDLLTypes.GrilleApp, GAI.ToString(), true, GrilleAppRet, DataAccess.ParadigmPlusAppConfig,
					DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, Cache.PKCacheUsedExclusions, pkCachedData.GrilleAppCacheClass[GAI].MRUNumber);
			}
			else
			{
				//retrive for database
				#region Build query
				string querystring = @"SELECT DisplayName,BarThickness,ExteriorOffset,InteriorOffset,InternalOffset,LightSpeedOffsetHead,LightSpeedOffsetSide,MinDistance,TDL,Moniker,GrilleAppOrder";
				// Help columns exist only from Schema010. CreateGrilleAppFromDataReader reads the
				// reader built from this column list.
				if (DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema010)
				{
					querystring += ",HelpImage,HelpDescription";
				}
				querystring += @" FROM GrilleApp ";
				if (DataAccess.RemoteMode)
					querystring += "WITH (NOLOCK) ";
					// Despite the indentation, the WHERE clause is appended in both modes. Only
					// the NOLOCK table hint depends on RemoteMode.
					querystring += "WHERE GAI = @GrilleAppID";

				#endregion
				using (System.Data.IDbCommand cmd = OnDemandConnection.Connection.CreateCommand())
				{
					cmd.CommandText = querystring;
					cmd.CommandType = CommandType.Text;
					IDbDataParameter GrilleAppIDParam = cmd.CreateParameter();
					GrilleAppIDParam.ParameterName = @"@GrilleAppID";
					GrilleAppIDParam.DbType = DbType.Int32;
					GrilleAppIDParam.Value = GAI;
					cmd.Parameters.Add(GrilleAppIDParam);
					using (System.Data.IDataReader dr = cmd.ExecuteReader())
					{
						// At most one row is read. When none matches, GrilleAppRet stays null and
						// everything after the fetch is skipped.
						if (dr.Read())
						{
							GrilleAppRet = CreateGrilleAppFromDataReader(GAI, dr, false, DataAccess, false);
							if (pkCachedData != null)
							{
								// The miss is logged only when this brand has a cache entry,
								// matching the condition under which the object may be cached
								// below.
								LogPKCacheHitOrMiss(PKDLLTypes.GrilleApp, GAI.ToString(), false, GrilleAppRet, DataAccess.ParadigmPlusAppConfig,
								DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, Cache.PKCacheUsedExclusions);
							}
						}
					}

				}
			}


			#region Fill in properties NOT found in the cache nor database
			if (GrilleAppRet != null)
			{
				//Get various settings that needs to be link to the grilleApp prior to fill in questions and answers stuff.
				FillGrilleAppProperties(GrilleAppRet, DataAccess);


				GrilleAppRet.ActiveProductGroup = null;
				// The filter type is resolved in steps. Example with every flag on: the
				// window-specific product group is tried first, then the global group if still
				// NotSet. A CPFR GrilleApp rule then replaces whatever was found. Finally, the
				// CPFR center rule applies if the result is NotSet or Overridden.
				FilteringTypes grilleAppFilterType = FilteringTypes.NotSet;
				if (UseFilterTypeForGrillApp)
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleApp, WSID, WID, GAI);
					grilleAppFilterType = GetObjectFilterType(DataAccess, ProductGroupKey, GrilleAppRet);
				}

				if (UseFilterTypeForGlobalGrillApp && grilleAppFilterType.Equals(FilteringTypes.NotSet))
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.GlobalGrilleApp, GAI);
					grilleAppFilterType = GetObjectFilterType(DataAccess, ProductGroupKey, GrilleAppRet);
				}
				if (UseCPFRForGrillApp)
				{
					// Unlike the global step, this assignment is not guarded by NotSet, so the
					// CPFR rule result overrides both product-group results.
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFRGrilleApp, null, null);
					grilleAppFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(ProductGroupKey);
				}
				if ((grilleAppFilterType.Equals(FilteringTypes.NotSet) || grilleAppFilterType.Equals(FilteringTypes.Overridden)) && UseCPFRForGrillAppCenter)
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFRGrilleAppCenter, null, null, null, GrilleAppRet.GAI);
					grilleAppFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(ProductGroupKey);
				}
				GrilleAppRet.FilterType = grilleAppFilterType;
				// FilterType must be set before the question loading below, which receives it as
				// an argument.
				GrilleAppRet.Visible = true;	//Always visible because we are using the object

				//gather grilleAppQuestion data
				if (WasAlreadyInCache)
				{
					// A cached object already carries its questions, so only their product-group
					// data is reloaded, using this call's window IDs and filter type.
					LoadGrilleQuestionProductGroups(GrilleAppRet.Questions, WID, WSID, GrilleAppRet.GAI, true, useProductGroupDates, ProductGroupKey, DataAccess, GrilleAppRet.FilterType);
				}
				else
				{
					// The PKDataMethod check and its exception are reached only on a miss; a cache
					// hit never examines the method.
					if (DataAccess.PKDataMethod == PKDataMethods.DB)
					{
						//From DB
						GrilleAppRet.Questions = GetGrilleAppQuestions(GrilleAppRet.GAI, WID, WSID, useProductGroupDates, ProductGroupKey, OnDemandConnection.Connection, DataAccess, GrilleAppRet.FilterType);
						SetDefaultAnswer(GrilleAppRet.Questions, GrilleAppRet.ParadigmPlusAppConfigTyped);
					}
					else if (DataAccess.PKDataMethod == PKDataMethods.Resource)
					{
						// The resource is looked up in the assembly of the object's runtime type.
						// If it is absent, InitDatabaseObjects(WID) runs instead, and
						// product-group loading still follows in both cases.
						System.IO.Stream InputStream = ExtractResource("Injected.bin", System.Reflection.Assembly.GetAssembly(GrilleAppRet.GetType()));
						if (InputStream != null)
						{
							GrilleAppDataWrapper InjectedGrilleAppQuestionData = new GrilleAppDataWrapper();
							InjectedGrilleAppQuestionData.LoadBinarySerialization(InputStream, null);
							InputStream.Dispose();
							GrilleAppRet.Questions = InjectedGrilleAppQuestionData.Questions;
							SetDefaultAnswer(GrilleAppRet.Questions, GrilleAppRet.ParadigmPlusAppConfigTyped);
						}
						else
							GrilleAppRet.InitDatabaseObjects(WID);

						LoadGrilleQuestionProductGroups(GrilleAppRet.Questions, WID, WSID, GrilleAppRet.GAI, true, useProductGroupDates, ProductGroupKey, DataAccess, GrilleAppRet.FilterType);
					}
					else//Bad setting
						throw new System.Exception("ERROR - no DB method? " + DataAccess.PKDataMethod.ToString());

					//Now that we have data for the grilleApp, save this data in the cache:
					#region save into cache
					//Obvious check first, don't want to duplicate this
					if (!DataAccess.CreatingPKCache && pkCachedData != null)
					{
						//if any of the following are true, do NOT cache this
						if (DataAccess.ParadigmPlusAppConfig != null && !Cache.PKCacheUsedExclusions.Contains(PKDLLTypes.GrilleApp))
						{
							//If the number in the settings ( GrilleAppLimit ) is 0, we are using no cacheing (or the client is doing it all automatically now)
							if (Cache.GrilleAppLimit > 0)
							{
								// Reaching here needs a non-null config, GrilleApp not in the
								// exclusion list, and a positive GrilleAppLimit. A clone is stored
								// rather than the returned instance, stamped with the current MRU
								// number.
								int MRUNumber = Cache.CurrentGrilleAppMRUNumber;
								((pkCachedData.GrilleAppCacheClass)).Add(GAI,
									new GrilleAppCacheInfo((AGrilleApp)GrilleAppRet.Clone(),
										System.Reflection.Assembly.GetAssembly(GrilleAppRet.GetType()),
										MRUNumber,
										GAI,
										DataAccess.CurrentBrandID));
								LogPKCacheClassAdd(PKDLLTypes.GrilleApp, GAI.ToString(), GrilleAppRet, DataAccess.ParadigmPlusAppConfig, DataAccess.CurrentBrandID, MRUNumber);
								// The entry is registered in both the per-brand class cache and
								// the cross-brand list before eviction runs, so eviction can
								// consider it along with older entries.
								Cache.AllCachedGrilleApps.Add(pkCachedData.GrilleAppCacheClass[GAI]);
								Cache.EvictLeastRecentlyUsedGrilleApps();
							}
							// Counted whenever caching is allowed for this type, even when
							// GrilleAppLimit is 0 and nothing was stored.
							Cache.GrilleAppMisses++;


						}
					}
					#endregion
				}
			}
			#endregion


			// The result is null only when no database row matched.
			return GrilleAppRet;
		}

		/// <summary>
		/// Follows the same cache, filter and question flow as GetGrilleApp for GrillePattern rows
		/// keyed by GPI.
		/// </summary>
		internal static AGrillePattern GetGrillePattern(int GPI, int WID, int WSID, IInternalDataAccess DataAccess, FENMERO.ParadigmSqlRetry.OnDemandConnection OnDemandConnection)
		{
			#region Locals
			PKDataCache Cache = DataAccess.PKDataCacheTyped;
			AGrillePattern GrillePatternRet = null;
			PKCachedData pkCachedData = GetPKDataCache(Cache, DataAccess.CurrentBrandID);
			bool useProductGroupDates = ((DataAccess.ParadigmPlusAppConfig != null) && (DataAccess.ParadigmPlusAppConfig.UseProductGroupDates));
			ProductGroupKey ProductGroupKey = useProductGroupDates ? new ProductGroupKey() : null;
			bool UseFilterTypeForGlobalGrillePattern = useProductGroupDates && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GlobalGrillePattern, DataAccess.UsedProductGroupObjectFilterTypes);
			bool UseFilterTypeForGrillePattern = useProductGroupDates && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrillePattern, DataAccess.UsedProductGroupObjectFilterTypes);
			bool UseCPFRForGrillePattern = ((DataAccess.CPFRs != null) && (DataAccess.CPFRs.Count > 0) && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFRGrillePattern, DataAccess.CPFRs.UsedFilterTypes));
			bool UseCPFRForGrillePatternCenter = ((DataAccess.CPFRs != null) && (DataAccess.CPFRs.Count > 0) && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFRGrillePatternCenter, DataAccess.CPFRs.UsedFilterTypes));


			if (UseCPFRForGrillePattern || UseCPFRForGrillePatternCenter)
				BuildProductFilterRulesHash(DataAccess.CPFRs, ref ProductGroupKey);

			bool WasAlreadyInCache = false;
			// As for grille apps, PK-cache creation and a missing brand entry both force a
			// database or resource load.
			if (!DataAccess.CreatingPKCache && pkCachedData != null)
				WasAlreadyInCache = (pkCachedData.GrillePatternCacheClass.ContainsClass(GPI));
			#endregion

			if (WasAlreadyInCache)	//Check cache before loading from the DB
			{
				//retrieve from cache
				GrillePatternRet = (AGrillePattern)pkCachedData.GrillePatternCacheClass[GPI].GrillePattern.Clone(DataAccess);

				Cache.GrillePatternHits++;

				pkCachedData.GrillePatternCacheClass[GPI].MRUNumber = Cache.CurrentGrillePatternMRUNumber;

				LogPKCacheHitOrMiss(PKDLLTypes.GrillePattern, GPI.ToString(), true, GrillePatternRet, DataAccess.ParadigmPlusAppConfig,
					DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, Cache.PKCacheUsedExclusions, pkCachedData.GrillePatternCacheClass[GPI].MRUNumber);
			}
			else
			{

				#region Build query
				//retrive for database
				string querystring = @"SELECT DisplayName,Moniker,GrillePatternOrder";
				if (DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema010)
				{
					querystring += ",HelpImage,HelpDescription";
				}
				// Schema063 adds the standard-pattern, parent and backend-name columns. Both
				// schema checks shape the reader that CreateGrillePatternFromDataReader consumes.
				if (DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema063)
				{
					querystring += ",IsStandardPattern,ParentGrillePatternID,BackendName";
				}
				querystring += @" FROM GrillePattern ";
				if (DataAccess.RemoteMode)
					querystring += "WITH (NOLOCK) ";
					// As above, the WHERE clause is always appended, and only NOLOCK depends on
					// RemoteMode.
					querystring += "WHERE GPI = @GrillePatternID";
				#endregion
				using (System.Data.IDbCommand cmd = OnDemandConnection.Connection.CreateCommand())
				{
					cmd.CommandText = querystring;
					cmd.CommandType = CommandType.Text;
					IDbDataParameter GrillePatternIDParam = cmd.CreateParameter();
					GrillePatternIDParam.ParameterName = @"@GrillePatternID";
					GrillePatternIDParam.DbType = DbType.Int32;
					GrillePatternIDParam.Value = GPI;
					cmd.Parameters.Add(GrillePatternIDParam);
					using (System.Data.IDataReader dr = cmd.ExecuteReader())
					{
						if (dr.Read())
						{
							GrillePatternRet = CreateGrillePatternFromDataReader(GPI, dr, false, DataAccess);

							if (pkCachedData != null)
							{
								// The miss is logged only when the brand has a cache entry. A
								// missing row leaves GrillePatternRet null and logs nothing.
								LogPKCacheHitOrMiss(PKDLLTypes.GrillePattern, GPI.ToString(), false, GrillePatternRet, DataAccess.ParadigmPlusAppConfig,
									DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, Cache.PKCacheUsedExclusions);
							}
						}
					}
				}
			}






			#region Fill in properties NOT found in the cache nor database

			if (GrillePatternRet != null)
			{
				//Get various settings that needs to be link to the grilleApp prior to fill in questions and answers stuff.
				FillGrillePatternProperties(GrillePatternRet, DataAccess);

				GrillePatternRet.ActiveProductGroup = null;
				FilteringTypes GrillePatternFilterType = FilteringTypes.NotSet;
				if (UseFilterTypeForGrillePattern)
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.GrillePattern, WSID, WID, GPI);
					GrillePatternFilterType = GetObjectFilterType(DataAccess, ProductGroupKey, GrillePatternRet);
				}

				if (UseFilterTypeForGlobalGrillePattern && GrillePatternFilterType.Equals(FilteringTypes.NotSet))
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.GlobalGrillePattern, GPI);
					GrillePatternFilterType = GetObjectFilterType(DataAccess, ProductGroupKey, GrillePatternRet);
				}
				if (UseCPFRForGrillePattern)
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFRGrillePattern, null, null);
					GrillePatternFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(ProductGroupKey);
				}
				// Same order as for grille apps: window group, then global if NotSet, then an
				// unconditional CPFR rule, then the CPFR center rule when NotSet or Overridden.
				if ((GrillePatternFilterType.Equals(FilteringTypes.NotSet) || GrillePatternFilterType.Equals(FilteringTypes.Overridden)) && UseCPFRForGrillePatternCenter)
				{
					ProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFRGrillePatternCenter, null, null, null, GrillePatternRet.GPI);
					GrillePatternFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(ProductGroupKey);
				}
				GrillePatternRet.FilterType = GrillePatternFilterType;
				GrillePatternRet.Visible = true;	//Always visible because we are using the object

				//gather grilleAppQuestion data
				if (WasAlreadyInCache)
				{
					// Unlike the grille-app path, this passes false and FilteringTypes.NotSet
					// rather than the pattern's resolved filter type.
					LoadGrilleQuestionProductGroups(GrillePatternRet.Questions, WID, WSID, GrillePatternRet.GPI, false, useProductGroupDates, ProductGroupKey, DataAccess, FilteringTypes.NotSet);
				}
				else
				{
					if (DataAccess.PKDataMethod == PKDataMethods.DB)
					{
						//From DB
						GrillePatternRet.Questions = GetGrillePatternQuestions(GrillePatternRet.GPI, WID, WSID, useProductGroupDates, ProductGroupKey, OnDemandConnection.Connection, DataAccess);
					}
					else if (DataAccess.PKDataMethod == PKDataMethods.Resource)
					{
						System.IO.Stream InputStream = ExtractResource("Injected.bin", System.Reflection.Assembly.GetAssembly(GrillePatternRet.GetType()));
						if (InputStream != null)
						{
							GrillePatternDataWrapper InjectedGrillePatternQuestionData = new GrillePatternDataWrapper();
							InjectedGrillePatternQuestionData.LoadBinarySerialization(InputStream, null);
							InputStream.Dispose();
							GrillePatternRet.Questions = InjectedGrillePatternQuestionData.Questions;
							SetDefaultAnswer(GrillePatternRet.Questions, GrillePatternRet.ParadigmPlusAppConfigTyped);
						}
						else
							GrillePatternRet.InitDatabaseObjects(WID);

						LoadGrilleQuestionProductGroups(GrillePatternRet.Questions, WID, WSID, GrillePatternRet.GPI, false, useProductGroupDates, ProductGroupKey, DataAccess, FilteringTypes.NotSet);
					}
					else
						throw new System.Exception("ERROR - no DB method? " + DataAccess.PKDataMethod.ToString());

					//Now that we have data for the grilleApp, save this data in the cache:
					#region save into cache
					//Obvious check first, don't want to duplicate this
					if (!DataAccess.CreatingPKCache && pkCachedData != null)
					{
						//if any of the following are true, do NOT cache this
						if (DataAccess.ParadigmPlusAppConfig != null && !Cache.PKCacheUsedExclusions.Contains(PKDLLTypes.GrillePattern))
						{
							//If the number in the settings ( GrillePatternLimit ) is 0, we are using no cacheing (or the client is doing it all automatically now)
							if (Cache.GrillePatternLimit > 0)
							{
								// Caching needs the same conditions as for grille apps: PK cache
								// not being created, a brand entry, a config, no exclusion for
								// GrillePattern, and a positive GrillePatternLimit.
								int MRUNumber = Cache.CurrentGrillePatternMRUNumber;
								((pkCachedData.GrillePatternCacheClass)).Add(GPI,
									new GrillePatternCacheInfo((AGrillePattern)GrillePatternRet.Clone(),
										System.Reflection.Assembly.GetAssembly(GrillePatternRet.GetType()),
										MRUNumber,
										GPI,
										DataAccess.CurrentBrandID));
								LogPKCacheClassAdd(PKDLLTypes.GrillePattern, GPI.ToString(), GrillePatternRet, DataAccess.ParadigmPlusAppConfig, DataAccess.CurrentBrandID, MRUNumber);
								Cache.AllCachedGrillePatterns.Add(pkCachedData.GrillePatternCacheClass[GPI]);
								// Eviction runs only after the new entry is in both the brand
								// cache and the cross-brand list.
								Cache.EvictLeastRecentlyUsedGrillePatterns();
							}
							// Incremented even when the limit is 0 and nothing was stored, so
							// misses count loads rather than insertions.
							Cache.GrillePatternMisses++;
						}
					}
					#endregion
				}
			}
			#endregion

			// Null when no GrillePattern row matched GPI; otherwise the object carries its filter
			// type, visibility and questions.
			return GrillePatternRet;
		}
	}
}
