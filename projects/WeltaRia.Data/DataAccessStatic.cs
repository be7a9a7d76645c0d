/*
 * Static helpers for the data-access layer. They pick injected or database PK access from a marker
 * file, read a global setting and question extra fields through parameterized ADO.NET commands,
 * and wrap lookups in a per-type sliding-expiration cache. They also open RaptorDB attribute
 * stores and stamp filter types onto a windowset's dimensions, layout questions and answers. The
 * class keeps no state of its own: RaptorDB handles, looked-up flags and the schema version belong
 * to the caller and arrive by ref under a caller-supplied lock. AddAndReturnParameter builds every
 * named parameter in the SQL methods except the question Guid, and BuildProductFilterRulesHash
 * runs before each centralized product filter rule lookup.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Caching;

using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using WeltaRia;
using WeltaRia.Data;
using WeltaRia.Data.Cache;

using RaptorDB;

namespace WeltaRia.Data
{
  internal partial class DataAccessStatic
  {
    internal const string KeySeparator = "\0||\0";

    /// <summary>
    /// Only whether Inject.dat exists directly under basePath matters; its contents are never read.
    /// The path is joined with a backslash, so C:\App is checked as C:\App\Inject.dat.
    /// </summary>
    internal static PKDataMethods DeterminePKVersionAccess(string basePath)
    {
      if (File.Exists(basePath + @"\Inject.dat"))
      {
        return PKDataMethods.Injected;
      }
      return PKDataMethods.Database;
    }

    /// <summary>
    /// A null config, a null brand list or a brand ID that Find does not return all yield false
    /// rather than throwing.
    /// </summary>
    internal static bool IsNomenclatureBrand(ParadigmPlusAppConfig appConfig, int brandID)
    {
      if (appConfig is null || appConfig.Brands is null)
      {
        return false;
      }
      var brand = appConfig.Brands.Find(brandID);
      return brand is not null && brand.DefinesNomenclature;
    }

    /// <summary>
    /// When both IDs are given, only the windowset rule type is considered. A series alone uses the
    /// dimensions-in-series type. A windowset with a null series matches neither branch and returns
    /// None. Each flag also requires a non-empty rule set whose UsedFilterTypes includes that
    /// linked-object type.
    /// </summary>
    internal static FilteringTypes DetermineCPRFForWindowsetOrSeries(int? iWindowSet, int? iSeriesID, CentralizedProductFilterRuleSet cpfRuleSets)
    {
      var bHasWindowsetCPRF = false;
      var bHasSeriesCPRF = false;
      if (iWindowSet != null && iSeriesID != null)
      {
        bHasWindowsetCPRF = cpfRuleSets is not null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Windowsets, cpfRuleSets.UsedFilterTypes);
      }
      else if (iSeriesID != null)
      {
        bHasSeriesCPRF = cpfRuleSets is not null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DimensionsInSeries, cpfRuleSets.UsedFilterTypes);
      }
      if (bHasWindowsetCPRF || bHasSeriesCPRF)
      {
        var objCPRFKey = new ProductGroupKey();
        if (bHasWindowsetCPRF)
        {
          objCPRFKey.SetData(LinkedObjectsForProductGroups.Windowsets, iSeriesID: iSeriesID, iWindowsetID: iWindowSet);
        }
        else
        {
          objCPRFKey.SetData(LinkedObjectsForProductGroups.DimensionsInSeries, iSeriesID: iSeriesID);
        }

        // The rule hash is built before the lookup, and both the rule set and the key are passed
        // by ref, so the lookup on the next line uses whatever this call leaves in them.
        BuildProductFilterRulesHash(ref cpfRuleSets, ref objCPRFKey);
        return cpfRuleSets.DetermineObjectRuleFilterType(objCPRFKey);
      }
      return FilteringTypes.None;
    }

    /// <summary>
    /// Only the first row is read. When no row matches, the result stays 0. The value is converted
    /// through double and then narrowed to float, so a stored value such as 0.1 comes back as the
    /// nearest float.
    /// </summary>
    internal static float GetGlobalSystemSetting(string Name, IDbConnection connection)
    {
      var sysGlobalSetting = (float)0.0;
      using (IDbCommand command = connection.CreateCommand())
      {
        command.CommandText = "select sysvalue from globalSystemSettings where Name = @Name";
        command.CommandType = CommandType.Text;
        AddAndReturnParameter(command, "@Name", Name, DbType.String);
        using (IDataReader reader = command.ExecuteReader())
        {
          if (reader.Read())
          {
            sysGlobalSetting = (float)Convert.ToDouble(reader[0]);
          }
        }
      }

      return sysGlobalSetting;
    }

    /// <summary>
    /// A null dictionary gives null rather than an empty array. Pair order follows the dictionary's
    /// enumeration order, and every key and value is carried over unchanged.
    /// </summary>
    internal static Tuple<K, V>[] DictionaryToArray<K, V>(IDictionary<K, V> dict)
    {
      if (dict == null)
      {
        return null;
      }

      return dict.Select(pair => new Tuple<K, V>(pair.Key, pair.Value)).ToArray();
    }

    /// <summary>
    /// The inverse of DictionaryToArray: null in gives null out. Dictionary.Add throws
    /// ArgumentException if two tuples share a key, so an array with duplicate keys cannot be
    /// converted.
    /// </summary>
    internal static IDictionary<K, V> ArrayToDictionary<K, V>(Tuple<K, V>[] arr)
    {
      if (arr == null)
      {
        return null;
      }

      var result = new Dictionary<K, V>(arr.Length);
      foreach (var tuple in arr)
      {
        result.Add(tuple.Item1, tuple.Item2);
      }

      return result;
    }

    /// <summary>
    /// The query always filters by question type. The integer ID takes precedence over the Guid,
    /// and the Guid is used only when the integer ID is null. Rows are returned as FieldName/Value
    /// pairs in reader order, and a query with no rows yields an empty array.
    /// </summary>
    internal static KeyValuePair<string, string>[] GetQuestionExtraFields(int? questionIntID, Guid? questionID, QuestionExtraFieldType questionType, DataProviderType? localDataProviderType, IDbConnection pplusConn)
    {
      var retVal = new List<KeyValuePair<string, string>>();
      using (IDbCommand command = pplusConn.CreateCommand())
      {
        string questionIDFilter = "SELECT FieldName, Value FROM QuestionExtraValues WHERE QuestionType = @questionType ";
        AddAndReturnParameter(command, "@questionType", Convert.ToInt32(questionType), DbType.Int32);
        if (questionIntID != null)
        {
          questionIDFilter += " AND QuestionIntID = @questionIntID";
          AddAndReturnParameter(command, "@questionIntID", questionIntID.Value, DbType.Int32);
        }
        else if (questionID != null)
        {
          questionIDFilter += " AND QuestionID = @questionID";
          IDbDataParameter pQuestionID = command.CreateParameter();
          pQuestionID.ParameterName = "@questionID";
          // A null provider type is treated like SQL Server, and the Guid is bound natively. Any
          // other provider receives the Guid's ToString text as a fixed-length string parameter of
          // size 38.
          if (localDataProviderType == null || localDataProviderType.Value == DataProviderType.SqlServer)
          {
            pQuestionID.DbType = DbType.Guid;
            pQuestionID.Value = questionID.Value;
          }
          else
          {
            pQuestionID.DbType = DbType.StringFixedLength;
            pQuestionID.Size = 38;
            pQuestionID.Value = questionID.ToString();
          }
          command.Parameters.Add(pQuestionID);
        }
        else if (questionType != QuestionExtraFieldType.Webset
                    && questionType != QuestionExtraFieldType.DimensionId
                    && questionType != QuestionExtraFieldType.QuestionInstanceId
                    && questionType != QuestionExtraFieldType.QuestionInstanceStatus
                    && questionType != QuestionExtraFieldType.WindowSetStatus
                    && questionType != QuestionExtraFieldType.AnswerIdentifier
                    && questionType != QuestionExtraFieldType.DataMethod)
        {
          // With neither ID present, only the listed types may run a query filtered by type alone.
          // Any other type returns null here, which differs from the empty array returned when a
          // query finds no rows.
          return null;
        }
        command.CommandText = questionIDFilter;

        using (IDataReader reader = command.ExecuteReader())
        {
          while (reader.Read())
          {
            retVal.Add(new KeyValuePair<string, string>(reader.GetString(0), reader.GetString(1)));
          }
        }
      }
      return retVal.ToArray();
    }

    /// <summary>
    /// Returns the data access XmlDesign Cache key to be used for the current or specified LcId.
    /// </summary>
    /// <param name="enableTranslator">true if translation is enabled.</param>
    /// <param name="translator">The Translator instance, or null</param>
    /// <remarks>
    /// The XmlDesignCache needs to be locale-aware because a product's Xmldesign
    /// will include language-specific data.
    /// 
    /// The LCID is what makes the DataAccess XmlDesignCache keys only load all the strings for one
    /// specific language at one time, even though the value is transformed in TranslateObjectDescendantsStatic 
    /// to the XPath cache key with the Question LeftLabel TLToken value inserted making the XPath
    /// cache key unique to have just one language's translations.  This won't be a problem as long 
    /// as the app developers are careful to translate just the language they are using for the value
    /// they are loading multiple times in the same run.  This method will also work for Dealer Portal in 
    /// case they ever need multiple Xref xmldesigns for different languages to be loaded correctly.  But
    /// since the LCID is just used as a cache key and not a real lookup key in database queries, the
    /// LCID is only used this way for Dealer Portal's statically created DataAccess.
    /// 
    /// </remarks>
    public static int GetLocaleCacheKey(bool enableTranslator, Translator translator)
    {
      if (!enableTranslator)
      { // No translator currently active, use default key.
        return 0;
      }
      // Worked example: with translation enabled and no translator, a thread whose current culture
      // is en-US yields 1033. With translation disabled, the result is 0 whatever translator is
      // passed.
      if (translator != null)
      {
        return translator.LCID;
      }
      return CultureInfo.CurrentCulture.LCID;
    }

    internal static V RunCachedLookup<V>(FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings settings, DataAccessCacheTimeToLiveSettings.CacheTypes cacheType, string key, Func<V> acquireData)
    {
      return RunCachedLookup<V, V>(cache, settings, cacheType, key, acquireData, null, null);
    }

    /// <summary>
    /// settings is read only when cache is non-null, so a null cache bypasses caching without
    /// touching settings.
    /// </summary>
    internal static V RunCachedLookup<V, T>(FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings settings, DataAccessCacheTimeToLiveSettings.CacheTypes cacheType, string key, Func<V> acquireData, Func<V, T> transformBeforeCache, Func<T, V> transformAfterCache)
    {
      // With caching off or disabled for this type, acquireData runs on every call and nothing is
      // stored.
      if (cache == null || !settings.Enabled(cacheType))
      {
        return acquireData();
      }
      // The enum name of the cache type becomes the cache ID, so all keys for one type share a
      // partition. Entries are not isolated per user.
      string cacheID = cacheType.ToString();
      bool isolatedByUser = false;
      // The policy is passed as a factory rather than built up front. Its sliding expiration comes
      // from the per-type time-to-live, so each access restarts the timer.
      Func<CacheItemPolicy> policyCreator = () => { return new CacheItemPolicy { SlidingExpiration = settings.TimeToLive(cacheType) }; };
      // Both transforms are needed to use the stored-form path. If either is null, the raw V is
      // cached and neither transform runs.
      if (transformAfterCache == null || transformBeforeCache == null)
      {
        return cache.Get(cacheID, key, policyCreator, isolatedByUser, acquireData).Value;
      }
      // In the transform path the cache holds T, not V. transformBeforeCache runs only when
      // acquireData runs, while transformAfterCache runs on every call, hit or miss.
      // DictionaryToArray and ArrayToDictionary fit these two slots.
      Func<T> valueMaker = () => { return transformBeforeCache(acquireData()); };
      var transitional = cache.Get(cacheID, key, policyCreator, isolatedByUser, valueMaker).Value;
      return transformAfterCache(transitional);
    }

    /// <summary>
    /// Only applies to Xref3 Databases: Opens RaptorP database files for attribute lookup.
    /// We recognize the need for a ProductLanguage parameter. However, because Raptor's data are independent of language
    /// this information is not available (requested) at runtime and thus cannot influence outcomes.
    /// </summary>
    /// <remarks>RaptorDB version was left at the current level (2.x) across all projects so we don't need 
    /// to update the RaptorDB dll after changes were made to add this.</remarks>
    internal static void InitRaptorDB(bool twoAttrKey, object locker, bool useRaptorDB, int pkVersion,
      PKDLLInfoByVersionList pkDLLList, int currentBrandID, BrandList brands, string configuratorPath, ref RaptorDBAttributeSchemaVersion raptorAttributeSchemaVersion,
      ref bool lookedUpRaptorTwoKeyDBInfo, ref ARaptorDBString attributeTableTwoAttrKey,
      ref bool lookedUpRaptorThreeKeyDBInfo, ref ARaptorDBString attributeTableThreeAttrKey)
    {
      // The caller's locker serializes the check-then-open sequence. This is needed because the
      // looked-up flags and table handles are shared through ref parameters.
      lock (locker)
      {
        if (useRaptorDB)
        {
          // Each key width is attempted at most once per set of flags, so the two-key and
          // three-key stores are opened independently.
          if ((twoAttrKey && !lookedUpRaptorTwoKeyDBInfo) || (!twoAttrKey && !lookedUpRaptorThreeKeyDBInfo))
          {
            PKDLLInfoByVersion oRaptorDBInfo = null;
            // A negative PK version skips the DLL list. The folder name then uses the version
            // number itself, for example pk-1.
            bool pkVersionIsMinusOne = pkVersion < 0;
            if (!pkVersionIsMinusOne)
            {
              oRaptorDBInfo = pkDLLList.Find(oDLLInfo => oDLLInfo.BrandID == currentBrandID && oDLLInfo.PKDLLType == PKDLLTypes.Attributes);
            }
            // The flag is set before the folder test, so a missing DLL entry or folder is not
            // retried later. The table reference is simply left as it was.
            if (twoAttrKey)
            {
              lookedUpRaptorTwoKeyDBInfo = true;
            }
            else
            {
              lookedUpRaptorThreeKeyDBInfo = true;
            }
            // MakeRaptorDBDirPath reads DLLPKVersion from the info whenever pkVersion is
            // non-negative. This guard keeps a null info from reaching it in that case.
            if (oRaptorDBInfo is not null || pkVersionIsMinusOne)
            {
              string sRaptorDBFolder = MakeRaptorDBDirPath(twoAttrKey, oRaptorDBInfo, pkVersion, currentBrandID, brands, configuratorPath);
              string sRaptorDBPath = sRaptorDBFolder + (twoAttrKey ? @"\AttributeDB12" : @"\AttributeDB");
              if (Directory.Exists(sRaptorDBFolder))
              {
                if (twoAttrKey)
                {
                  attributeTableTwoAttrKey = new RaptorDBString32(sRaptorDBPath, false, true);
                  // Both branches write the same schema version ref, so it reflects whichever
                  // store was opened most recently.
                  raptorAttributeSchemaVersion = RaptorDataAccessStatic.GetSchemaVersion(attributeTableTwoAttrKey);
                }
                else
                {

                  attributeTableThreeAttrKey = new RaptorDBString32(sRaptorDBPath, false, true);
                  raptorAttributeSchemaVersion = RaptorDataAccessStatic.GetSchemaVersion(attributeTableThreeAttrKey);
                }
              }
            }
          }
        }
      }
    }

    private static string MakeRaptorDBDirPath(bool twoAttrKey, PKDLLInfoByVersion raptorDBInfo, int pkVersion, int currentBrandID, BrandList brands, string configuratorPath)
    {
      // A nonzero brand ID is looked up in brands and its BackendName is read directly. Brand 0
      // uses no backend segment.
      string sBackendName = currentBrandID != 0 ? brands.Find(currentBrandID).BackendName : string.Empty;
      if (currentBrandID != 0)
      {
        sBackendName = @"\" + sBackendName;
      }
      else
      {
        sBackendName = string.Empty;
      }
      // Example: configuratorPath C:\Cfg, pkVersion -1, brand 0 and two keys give
      // C:\Cfg\pk-1\Attributes12. The opened file is then ...\Attributes12\AttributeDB12. A
      // nonzero brand puts its backend name between the version and the Attributes folder.
      string sRaptorDBFolder = configuratorPath + @"\pk" + (pkVersion < 0 ? pkVersion.ToString() : raptorDBInfo.DLLPKVersion.ToString()) + sBackendName + (twoAttrKey ? @"\Attributes12" : @"\Attributes");
      return sRaptorDBFolder;
    }

    /// <summary>
    /// The parameter is added to the command before being returned, so callers may still change it,
    /// for example setting Size. The caller sets CommandText independently of the order in which
    /// parameters are added.
    /// </summary>
    internal static IDbDataParameter AddAndReturnParameter(IDbCommand command, string Name, object Value, DbType type)
    {
      IDbDataParameter param = command.CreateParameter();
      param.ParameterName = Name;
      param.DbType = type;
      param.Value = Value;
      command.Parameters.Add(param);
      return param;
    }

    /// <summary>
    /// One ProductGroupKey is reused for every lookup, and SetData re-targets it before each call.
    /// Each object's ActiveProductGroup is cleared before its lookup. For dimensions and questions,
    /// the windowset-specific BOM lookup comes first, and the generic object lookup runs only if
    /// that yields None. A centralized rule, when its type is used, then overrides either result.
    /// </summary>
    internal static void LoadWindowSetProductGroups(AWindowset oWindowSet, bool bUseProductGroups, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes, clsProductGroupsHelper ProductGroupHelper, Hashtable ProductGroups, Guid ClientID, string BizSegmentCode, CentralizedProductFilterRuleSet cpfRuleSets)
    {
      int iWindowSetID = oWindowSet.WSID;
      iWindowSetID.ToString();
      // Without product groups the key is null. The windowset therefore gets None and a cleared
      // ActiveProductGroup.
      ProductGroupKey objProductGroupKey = bUseProductGroups ? new ProductGroupKey() : null;
      FilteringTypes iObjFilterType;
      if (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Windowsets, UsedProductGroupObjectFilterTypes))
      {
        objProductGroupKey.SetData(LinkedObjectsForProductGroups.Windowsets, iWindowSetID);
        iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oWindowSet);
      }
      else
      {
        oWindowSet.ActiveProductGroup = null;
        iObjFilterType = FilteringTypes.None;
      }
      oWindowSet.FilterType = iObjFilterType;

      //Test to see if this windowset objecttype needs to have the productgroups initialized.
      var lBOM1Used = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DimensionInWindowsetBOM1, UsedProductGroupObjectFilterTypes);
      var lBOM2Used = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DimensionInWindowsetBOM2, UsedProductGroupObjectFilterTypes);
      var lDimUsed = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Dimension, UsedProductGroupObjectFilterTypes);
      var lAnswerBOM1Used = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.AnswerInWindowsetBOM1, UsedProductGroupObjectFilterTypes);
      var lAnswerBOM2Used = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.AnswerInWindowsetBOM2, UsedProductGroupObjectFilterTypes);
      var lAnswerUsed = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Answer, UsedProductGroupObjectFilterTypes);
      var lQuestionUsed = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Question, UsedProductGroupObjectFilterTypes);
      var lQuestionAnswerUsed = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.QuestionAnswer, UsedProductGroupObjectFilterTypes);

      // These four centralized-rule flags depend only on the rule set, not on bUseProductGroups.
      // All flags are computed once, before the loops, instead of per object.
      var lLayoutQuestionBOM1CPRFUsed = cpfRuleSets is not null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LayoutQuestionBOM1, cpfRuleSets.UsedFilterTypes);
      var lLayoutQuestionCPRFUsed = cpfRuleSets is not null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LayoutQuestion, cpfRuleSets.UsedFilterTypes);
      var lLayoutQuestionAnswerBOM1CPRFUsed = cpfRuleSets is not null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LayoutQuestionAnswerBOM1, cpfRuleSets.UsedFilterTypes);
      var lLayoutQuestionAnswerCPRFUsed = cpfRuleSets is not null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LayoutQuestionAnswer, cpfRuleSets.UsedFilterTypes);

      if (lLayoutQuestionBOM1CPRFUsed || lLayoutQuestionCPRFUsed || lLayoutQuestionAnswerBOM1CPRFUsed || lLayoutQuestionAnswerCPRFUsed)
      {
        BuildProductFilterRulesHash(ref cpfRuleSets, ref objProductGroupKey);
      }
      // Dimensions use the BOM1 key types, while layout questions further down use the BOM2 types.
      foreach (Dimension oDim in oWindowSet.Dimensions)
      {
        iObjFilterType = FilteringTypes.None;
        oDim.ActiveProductGroup = null;
        if (lBOM1Used)
        {
          objProductGroupKey.SetData(LinkedObjectsForProductGroups.DimensionInWindowsetBOM1, iWindowSetID, oDim.DimensionID);
          iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oDim);
        }
        // The generic Dimension key is a fallback. It is queried only when the windowset-specific
        // BOM1 lookup was unused or returned None.
        if (lDimUsed && iObjFilterType == FilteringTypes.None)
        {
          objProductGroupKey.SetData(LinkedObjectsForProductGroups.Dimension, iObjectID: oDim.DimensionID);
          iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oDim);
        }

        // Test for the use of BOM1 CPRF
        if (lLayoutQuestionBOM1CPRFUsed)
        {
          // The centralized rule result replaces the product-group result outright, including
          // replacing a non-None value with None.
          objProductGroupKey.SetData(LinkedObjectsForProductGroups.LayoutQuestionBOM1, iDimensionID: oDim.DimensionID);
          iObjFilterType = cpfRuleSets.DetermineObjectRuleFilterType(objProductGroupKey);
        }

        oDim.FilterType = iObjFilterType;

        foreach (Answer oAnswer in oDim.Answers)
        {
          iObjFilterType = FilteringTypes.None;
          oAnswer.ActiveProductGroup = null;
          if (lAnswerBOM1Used)
          {
            objProductGroupKey.SetData(LinkedObjectsForProductGroups.AnswerInWindowsetBOM1, iWindowSetID, oDim.DimensionID, oAnswer.ID);
            iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oAnswer);
          }
          if (lAnswerUsed && iObjFilterType == FilteringTypes.None)
          {
            objProductGroupKey.SetData(LinkedObjectsForProductGroups.Answer, iObjectID: oAnswer.ID);
            iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oAnswer);
          }

          // Test for the use of Answer BOM1 CPRF
          if ((oDim.FilterType == FilteringTypes.None || oDim.FilterType == FilteringTypes.Include) && lLayoutQuestionAnswerBOM1CPRFUsed)
          {
            // An answer's centralized rule is consulted only while its dimension is None or
            // Include. Any other filter type on the dimension leaves the answer with its
            // product-group result.
            objProductGroupKey.SetData(LinkedObjectsForProductGroups.LayoutQuestionAnswerBOM1, iDimensionID: oDim.DimensionID, iAnswerID: oAnswer.ID);
            iObjFilterType = cpfRuleSets.DetermineObjectRuleFilterType(objProductGroupKey);
          }

          oAnswer.FilterType = iObjFilterType;
        }
      }
      // Layout questions repeat the dimension pattern. The question ID fills the slot that holds
      // the dimension ID in the BOM1 keys.
      foreach (Question oQuestion in oWindowSet.LayoutQuestions)
      {
        iObjFilterType = FilteringTypes.None;
        oQuestion.ActiveProductGroup = null;
        if (lBOM2Used)
        {
          // Example: for windowset 12, question 7 and answer 3, the question key is
          // DimensionInWindowsetBOM2 with 12 and 7. Its answer key is AnswerInWindowsetBOM2 with
          // 12, 7 and 3.
          objProductGroupKey.SetData(LinkedObjectsForProductGroups.DimensionInWindowsetBOM2, iWindowSetID, oQuestion.QuestionID);
          iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oQuestion);
        }
        if (lQuestionUsed && iObjFilterType == FilteringTypes.None)
        {
          objProductGroupKey.SetData(LinkedObjectsForProductGroups.Question, iObjectID: oQuestion.QuestionID);
          iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oQuestion);
        }

        // Test for the use of LayoutQuestion CPRF
        if (lLayoutQuestionCPRFUsed)
        {
          // The LayoutQuestion rule key carries the question ID in its dimension-ID slot, matching
          // how BOM2 keys place questions.
          objProductGroupKey.SetData(LinkedObjectsForProductGroups.LayoutQuestion, iDimensionID: oQuestion.QuestionID);
          iObjFilterType = cpfRuleSets.DetermineObjectRuleFilterType(objProductGroupKey);
        }

        oQuestion.FilterType = iObjFilterType;

        foreach (Answer oAnswer in oQuestion.Answers)
        {
          iObjFilterType = FilteringTypes.None;
          oAnswer.ActiveProductGroup = null;
          if (lAnswerBOM2Used)
          {
            objProductGroupKey.SetData(LinkedObjectsForProductGroups.AnswerInWindowsetBOM2, iWindowSetID, oQuestion.QuestionID, oAnswer.ID);
            iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oAnswer);
          }
          if (lQuestionAnswerUsed && iObjFilterType == FilteringTypes.None)
          {
            objProductGroupKey.SetData(LinkedObjectsForProductGroups.QuestionAnswer, iObjectID: oAnswer.ID);
            iObjFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, objProductGroupKey, ClientID, BizSegmentCode, oAnswer);
          }

          // Test for use of LayoutQuestionAnswer CPRF
          if ((oQuestion.FilterType == FilteringTypes.None || oQuestion.FilterType == FilteringTypes.Include) && lLayoutQuestionAnswerCPRFUsed)
          {
            // Answers under a question get centralized rules only when the question's own filter
            // type is None or Include. This mirrors the gating on dimension answers.
            objProductGroupKey.SetData(LinkedObjectsForProductGroups.LayoutQuestionAnswer, iDimensionID: oQuestion.QuestionID, iAnswerID: oAnswer.ID);
            iObjFilterType = cpfRuleSets.DetermineObjectRuleFilterType(objProductGroupKey);
          }

          oAnswer.FilterType = iObjFilterType;
        }
      }
    }
  }
}
