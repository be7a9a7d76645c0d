/*
 * Serves group attribute, pricing, window set, product tree, inclusion and parametric lookups for
 * RemoteDataAccess by opening a SQL connection per call and handing it, with the instance's schema
 * version and cache objects, to static helpers on DataAccessStatic. Many methods serialize on the
 * shared m_sLocker; the attribute and price lookups first go through RunCachedLookup with a
 * composed string key and take the lock only inside the delegate that queries the database. The
 * GetInclusionsQuery overloads build SQL text, RunInclusionsQuery turns it into a set of windowset
 * IDs, and that set then limits window set image lists and product trees. ArrayList-returning
 * overloads wrap list-returning ones, and short overloads fill in defaults before delegating.
 * Parametric objects are taken from a PK data cache, then from a second in-memory cache, then from
 * the database.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;

using TormeVex;
using WeltaRia.Data.Cache;
using SchemaVersion = WeltaRia.DBSchemaVersions;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess
    {

        #region QuestionLookup

        /// <summary>
        /// Returns the legacy filtering table for a group as nested string lists. It keeps them in
        /// an instance dictionary for the life of this object, so the legacy helper runs at most
        /// once per GroupID. It does not go through RunCachedLookup, and a stored entry is never
        /// replaced.
        /// </summary>
        [Obsolete("Use LookupQAFilteringTable to get the table data in rows instead of columns")]
        public List<List<String>> LookupFilteringTable(int GroupID)
        {
            List<List<String>> oQuestionResults = null;
            // The creation, the lookup and the Add all run under the lock, so a second caller
            // missing the same GroupID finds the first caller's entry.
            lock (m_sLocker)
            {
                // The dictionary is created lazily on the first call; doing this inside the lock
                // keeps two first callers from each creating a dictionary and losing one another's
                // entries.
                if (m_QuestionFilteringLookupTable == null)
                {
                    m_QuestionFilteringLookupTable = new Dictionary<int,List<List<String>>>();
                }

                if(!m_QuestionFilteringLookupTable.TryGetValue(GroupID, out oQuestionResults))
                {
                    // Only a miss opens a connection, and the using block disposes it before the
                    // lock is released.
                    using(SqlConnection oConnection = GetSQLConnection())
                    {
                        oQuestionResults = DataAccessStatic.LookupQAFilteringTableLegacy(oConnection, GroupID, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);

                        // Add cannot meet a duplicate key because TryGetValue just failed under
                        // the same lock. A null result is stored as well, so later calls for that
                        // GroupID return null without querying again.
                        m_QuestionFilteringLookupTable.Add(GroupID, oQuestionResults);
                    }
                }
            }

            // The list returned is the instance held in the dictionary, so a caller that modifies
            // it changes what every later caller for that GroupID receives.
            return oQuestionResults;
        } // End LookupFilteringTable()

        /// <summary>
        /// Returns the group's filtering table as a jagged string array, cached through
        /// RunCachedLookup under the Attribute cache type rather than in a per-instance dictionary.
        /// </summary>
        public string[][] LookupQAFilteringTable(int groupId)
        {
            // Key parts are joined with a separator containing NUL characters, so text inside a
            // part rarely mimics a boundary. With a plain "|" separator, the parts "a|b","c" and
            // "a","b|c" would both give "a|b|c". For groupId 42 the key is the literal prefix, the
            // separator, then "42"; the prefix keeps these entries apart from GetAttributeRecords
            // entries for the same group. This key has no date part, unlike the attribute and
            // price keys below.
            return DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute, String.Join("\0||\0", "FullAttributeRecordsStringArray", groupId.ToString()), () =>
            {
                // The lock is taken inside the delegate, so it covers only the database work. A
                // caller that the cache wrapper answers without invoking the delegate never waits
                // on m_sLocker.
                lock (m_sLocker)
                {
                    using (SqlConnection oConnection = GetSQLConnection())
                    {
                        return DataAccessStatic.LookupQAFilteringTable(oConnection, groupId, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
                    }
                }
            });
        }

        /// <summary>Gets all attribute records for a group.</summary>
        /// <param name="groupId">ID of the product group.</param>
        /// <returns>A list of <see cref="FullAttributeRecord"/> objects, optionally excluding those that are past their
        /// obsolete date.</returns>
        /// <remarks>This method uses the <see cref="DataAccessStatic.GetAttributeRecords"/> method to retrieve attribute
        /// records.</remarks>
        /// <seealso cref="FullAttributeRecord.CreateFromDataRow(DataRow)"/>
        public IReadOnlyList<FullAttributeRecord> GetAttributeRecords(int groupId)
        {
            // The key ends with the ticks of EffectiveOrCurrentDate.Date, which is midnight of
            // that day. Calls at 09:00 and at 17:30 on the same date therefore produce equal tick
            // strings and share one entry, while the next day starts a new entry.
            return DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute, String.Join("\0||\0", "FullAttributeRecords", groupId.ToString(), EffectiveOrCurrentDate.Date.Ticks.ToString()), () =>
            {
                lock (m_sLocker)
                {
                    using (SqlConnection oConnection = GetSQLConnection())
                    {
                        // The helper receives the full EffectiveOrCurrentDate, while the key keeps
                        // only its day. The cached records therefore reflect the time of whichever
                        // call on that day first ran this delegate.
                        return DataAccessStatic.GetAttributeRecords(oConnection, groupId, EffectiveOrCurrentDate, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
                    }
                }
            });
        }

        /// <summary>Looks up attribute records by attr1, limited by a group.</summary>
        /// <param name="groupId">ID of the product group.</param>
        /// <param name="attr1">The first attribute.</param>
        /// <returns>A list of <see cref="FullAttributeRecord"/> objects.</returns>
        /// <remarks>This method uses the <see cref="DataAccessStatic.LookupAttributesByAttr1"/> method to lookup
        /// attribute records.</remarks>
        /// <seealso cref="FullAttributeRecord.CreateFromDataRow(DataRow)"/>
        public IReadOnlyList<FullAttributeRecord> LookupAttributesByAttr1(int groupId, string attr1)
        {
            // attr1 goes into the key unchanged, so values that differ only in case or spacing are
            // cached separately. String.Join treats a null attr1 as empty, so null and "" share
            // one key.
            return DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Attribute, String.Join("\0||\0", "LookupAttributesByAttr1", groupId.ToString(), attr1, EffectiveOrCurrentDate.Date.Ticks.ToString()), () =>
            {
                lock (m_sLocker)
                {
                    using (SqlConnection oConnection = GetSQLConnection())
                    {
                        return DataAccessStatic.LookupAttributesByAttr1(oConnection, groupId, attr1, EffectiveOrCurrentDate, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
                    }
                }
            });
        }
        #endregion

        /// <summary>Gets the list of client grouping IDs.</summary>
        /// <returns>A hash list of client grouping IDs.</returns>
        public HashSet<int> GetClientGroupingIds()
        {
            // The whole call, including the connection, runs under m_sLocker; nothing is cached at
            // this level, so each call goes through the helper.
            lock (m_sLocker)
            {
                using (SqlConnection oConnection = GetSQLConnection())
                {
                    // Wrapping the helper's sequence in a HashSet drops any duplicate IDs before
                    // the set is returned.
                    return new HashSet<int>(DataAccessStatic.GetClientGroupingIds(oConnection, null, oClientInfo, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings));
                }
            }
        } // end GetClientGroupingIds()

        #region StandardPricing

        /// <summary>
        /// The method takes the Attributes and looks at a Price Group for a matching Price
        /// </summary>
        /// <param name="PriceCode"> The Price Code (Used for LookupTable) </param>
        /// <param name="PriceGroup"> The Price Group of the pricing </param>
        /// <param name="Attr1"> Attribute one to match </param>
        /// <param name="Attr2"> Attribute two to match </param>
        /// <param name="priceBook">Optional parameter that indicates which price book to look at.</param>
        /// <param name="bizSegment">The business segment of the user requesting the price lookup.</param>
        /// <returns> FLoating point attribute representing the Price </returns>
        public Single LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook, string bizSegment)
        {
            //Price lookups can get called thousands of times per export process, so even with caching of many calls to the db for
            //identical prices the profiler refuses to drop this off the most time consuming calls.  Therefore we're going to
            //remove the wrapper here too.
            return DataAccessStatic.RunCachedLookup(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.Price, String.Join("\0||\0", PriceCode, PriceGroup, Attr1, Attr2, priceBook, bizSegment, EffectiveOrCurrentDate.Date.Ticks.ToString()), () =>
            {
                // Key example: PriceCode "P", PriceGroup "G", Attr1 "A", Attr2 "B", priceBook 0
                // and bizSegment "" become the parts "P","G","A","B","0","", followed by the day's
                // ticks. Because ints and strings are mixed, the object overload of String.Join is
                // used and formats priceBook with ToString. Price entries use their own cache
                // type, separate from attribute entries.
                lock (m_sLocker)
                {
                    using (var connection = GetSQLConnection())
                    {
                        // The date passed here is the full EffectiveOrCurrentDate while the key
                        // keeps only its day, the same split as in GetAttributeRecords.
                        return DataAccessStatic.LookupPricingAttr(connection, true, null, m_eCurrentSchemaVersion, PriceCode, PriceGroup, Attr1, Attr2, priceBook, bizSegment, EffectiveOrCurrentDate, m_oCache, m_oCacheSettings);
                    }
                }
            });
        }


        /// <summary>Looks up the pricing attribute.</summary>
        /// <param name="PriceCode">The price code.</param>
        /// <param name="PriceGroup">The price group of the pricing.</param>
        /// <param name="Attr1">The first attribute to match.</param>
        /// <param name="Attr2">The second attribute to match.</param>
        /// <param name="priceBook">Indicates which price book to look at.</param>
        /// <returns>A floating point attribute representing the Price.</returns>
        public Single LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook)
        {
            // Omitting the business segment means String.Empty. That value becomes an empty part
            // in the price cache key and is passed to the query as the segment.
            return LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, priceBook, String.Empty);
        }

        /// <summary>
        /// The method takes the Attributes and looks at a Price Group for a matching Price
        /// </summary>
        /// <param name="PriceCode"> The Price Code (Used for LookupTable) </param>
        /// <param name="PriceGroup"> The Price Group of the pricing </param>
        /// <param name="Attr1"> Attribute one to match </param>
        /// <param name="Attr2"> Attribute two to match </param>
        /// <returns> FLoating point attribute representing the Price </returns>
        public Single LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2)
        {
            // Omitting the price book means 0. Calls go from four arguments to five to six, so
            // every LookupPricingAttr overload ends in the same cached lookup.
            return LookupPricingAttr(PriceCode, PriceGroup, Attr1, Attr2, 0);
        }

        #endregion

        #region AttributeTableFormat 


        /// <summary>
        /// Get number of number of columns in the first row, and get column names from first row
        /// This function is for enhanced attributes only. 0 in attr1/attr2 on the first row indicates no more data. 
        /// There can be maximum of 26 columns in the speadsheet(A-Z). Pricing is always in the first column - A.
        /// </summary>
        public AttributesTableFormat GetAttributeTableFormat(WeltaRia.AttributesTableType attributesTableType, int groupId)
        {
            // Opens its own connection without m_sLocker or a cache wrapper at this level. The
            // schema version comes from the CurrentSchemaVersion property rather than from the
            // m_eCurrentSchemaVersion field that most other methods here read.
            using (SqlConnection connection = GetSQLConnection())
            {
                return DataAccessStatic.GetAttributeTableFormat(connection, attributesTableType, groupId, this.CurrentSchemaVersion, m_oCache, m_oCacheSettings);
            }
        }
        #endregion

        #region Tree  
        /// <summary>
        /// Same window set images as GetWindowSetImages(TreeID), converted to an ArrayList.
        /// </summary>
        public System.Collections.ArrayList GetWindowSets(int TreeID)
        {
            return GetWindowSetImages(TreeID).ToArrayList();
        }

        public WindowSetImagesList GetWindowSetImages(int TreeID)
        {
            lock (m_sLocker)
            {
                using (var mainCon = CreateOnDemandConnection())
                {
                    // Null stands where the other overloads pass the set of included windowset
                    // IDs. m_FilteredWindowSetsCache goes by ref, so the helper can replace the
                    // instance field; holding m_sLocker keeps the locked callers from replacing it
                    // at the same time.
                    return DataAccessStatic.GetWindowSetImages(TreeID, null, true, sSecurityXML, null /* dataProviderType */,
                        mainCon, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator,
                        m_oTranslator, this.CurrentSchemaVersion, ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        }

        /// <summary>
        /// Resolves a window set's name. A client-specific alternate description wins; otherwise
        /// the NAME column of the window set row is read, and "" is returned when no row comes
        /// back.
        /// </summary>
        public string GetWindowSetFullName(int WindowSetID)
        {
            lock (m_sLocker)
            {
                System.String sRetVal = "";

                using (SqlConnection oSQLConnection = GetSQLConnection())
                {
                    // The open SqlConnection is wrapped in an OnDemandConnection for the helper,
                    // so the alternate lookup and the fallback query share one connection.
                    string altFullName = DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WindowSetID,
                        new OnDemandConnection(oSQLConnection), m_eCurrentSchemaVersion, null /* dataProviderType */, m_oCache, m_oCacheSettings);
                    // Any non-null result is returned, including an empty string; only null falls
                    // through to the default query.
                    if (altFullName != null) return altFullName;
                    
                    //Default behaviour
                    SqlCommand oCommand;

                    // From Version44 on, a stored procedure is used; older schemas read the
                    // windowsets table directly, so the branch taken must match the database this
                    // instance talks to.
                    if (m_eCurrentSchemaVersion >= SchemaVersion.Version44)
                    {
                        oCommand = new SqlCommand("GetWindowSetName", oSQLConnection);
                        oCommand.CommandType = CommandType.StoredProcedure;

                        oCommand.Parameters.Add(new SqlParameter("@WindowSetID", SqlDbType.Int) { Value = WindowSetID });
                    }
                    else
                    {
                        string sWSQuery = "select Name from windowsets  with (NOLOCK) where windowsetID = @WindowsetID";
                        oCommand = new SqlCommand(sWSQuery, oSQLConnection);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@WindowsetID", WindowSetID.ToString());
                    }
                    // This using disposes the command whichever branch built it.
                    using (oCommand)
                    {
                        // CommandBehavior.CloseConnection closes the connection as soon as the
                        // reader is disposed, before the outer using disposes it again.
                        using (SqlDataReader oDataReader = oCommand.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (oDataReader.Read())
                            {
                                // Only the first row is read, and its NAME value is cast directly
                                // to string.
                                sRetVal = (string)oDataReader["NAME"];
                            }
                        }
                    }
                    return sRetVal;
                }
            }

        } // End GetWindowSetFullName()

        /// <summary>
        /// Follows the same path as GetWindowSetFullName, except that the fallback reads the
        /// DISPNAME column and converts it with ToString, so a database null becomes "".
        /// </summary>
        public string GetWindowSetName(int WindowSetID)
        {
            lock (m_sLocker)
            {

                SqlCommand oCommand;
                System.String sRetVal = "";

                using (SqlConnection oSQLConnection = GetSQLConnection())
                {
                    string altFullName = DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WindowSetID,
                        new OnDemandConnection(oSQLConnection), m_eCurrentSchemaVersion, null /* dataProviderType */, m_oCache, m_oCacheSettings);
                    if (altFullName != null) return altFullName;

                    //Default behaviour
                    if (m_eCurrentSchemaVersion >= SchemaVersion.Version44)
                    {
                        oCommand = new SqlCommand("GetWindowSetName", oSQLConnection);
                        oCommand.CommandType = CommandType.StoredProcedure;

                        oCommand.Parameters.Add(new SqlParameter("@WindowSetID", SqlDbType.Int) { Value = WindowSetID });
                    }
                    else
                    {
                        // The pre-Version44 query selects both DISPNAME and Name, but only
                        // DISPNAME is read below.
                        string sWSQuery = "select DISPNAME, Name from windowsets  with (NOLOCK) where windowsetID = " + WindowSetID.ToString();
                        oCommand = new SqlCommand(sWSQuery, oSQLConnection);
                        oCommand.CommandType = CommandType.Text;
                    }
                    using (SqlDataReader oDataReader = oCommand.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        if (oDataReader.Read())
                        {
                            sRetVal = oDataReader["DISPNAME"].ToString();
                        }
                    }
                }
                return sRetVal;
            }

        } // End GetWindowSetName()
        #endregion

        #region WindowSets
        /// <summary>
        /// ArrayList form of GetWindowSetImages(TreeID, WSID).
        /// </summary>
        public System.Collections.ArrayList GetWindowSets(int TreeID, int WSID)
        {
            return GetWindowSetImages(TreeID, WSID).ToArrayList();
        } // End GetWindowSets

        public WindowSetImagesList GetWindowSetImages(int treeID, int wsid)
        {
            lock (m_sLocker)
            {
                using (var mainCon = CreateOnDemandConnection())
                {
                    // The IDs that wsid includes in the standard Inclusions table become the set
                    // that limits the images returned for the tree.
                    HashSet<int> includeWSIDs = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid), mainCon, m_oCache, m_oCacheSettings);

                    return DataAccessStatic.GetWindowSetImages(treeID, includeWSIDs, true, sSecurityXML, null /* dataProviderType */,
                        mainCon, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator,
                        m_oTranslator, this.CurrentSchemaVersion, ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        }

        public WindowSetImagesList GetWindowSetImages(int treeID, int wsid, CustomLocation location, bool opp)
        {
            lock (m_sLocker)
            {
                using (OnDemandConnection mainCon = CreateOnDemandConnection())
                {
                    // With opp false, the set holds window sets that wsid includes at the given
                    // location or at the Library location; with opp true, it holds window sets
                    // that include wsid.
                    HashSet<int> includeWSIDs = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid, location, opp), mainCon, m_oCache, m_oCacheSettings);

                    return DataAccessStatic.GetWindowSetImages(treeID, includeWSIDs, true, sSecurityXML, null /* dataProviderType */,
                        mainCon, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator,
                        m_oTranslator, this.CurrentSchemaVersion, ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        }

        public WindowSetImagesList GetWindowSetImages(int treeID, StackingInclusionFilterList filters)
        {
            using (OnDemandConnection mainCon = CreateOnDemandConnection())
            {
                // A null or empty filter list yields a null query. Per the null handling in
                // GetIncludes, that gives a null set here, the same value the single-argument
                // overload passes.
                HashSet<int> includeWSIDs = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(filters), mainCon, m_oCache, m_oCacheSettings);

                return DataAccessStatic.GetWindowSetImages(treeID, includeWSIDs, true, sSecurityXML, null /* dataProviderType */,
                    mainCon, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator,
                    m_oTranslator, this.CurrentSchemaVersion, ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
            }
        }
        #endregion


        #region Marketing Text

        public List<string> LoadMarketingTextForNode(int nodeID, InTreeTypes nodeType)
        {
            lock (m_sLocker)
            {
                // This list is replaced by the helper's result below.
                List<string> oLines = new List<string>();

                using (OnDemandConnection mainCon = this.CreateOnDemandConnection())
                {
                    // The config's EnableMarketingText flag and the translator settings go to the
                    // helper, which decides which lines come back.
                    oLines = DataAccessStatic.LoadMarketingTextForTreeNode(nodeID, nodeType, mainCon, m_eCurrentSchemaVersion, m_oAppConfig.EnableMarketingText, m_bEnableTranslator, m_oTranslator, m_oCache, m_oCacheSettings);
                }

                return oLines;
            }
        } // End LoadMarketingTextForNode()
        #endregion

        #region ProductTree

        /// <summary>
        /// ArrayList form of the two-argument BuildProductTreeList, which neither prunes nor
        /// restricts by windowset ID.
        /// </summary>
        public ArrayList BuildProductTree(bool loadWindowsetsIntoTree, int tokenID)
        {
            return BuildProductTreeList(loadWindowsetsIntoTree, tokenID).ToArrayList();
        } // End BuildProductTree()



        public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID,bool pruneTreeNodesWithoutWindowsets, List<int> restrictToWindowSetIDs)
        {
            lock (m_sLocker)
            {
                using (var oDataConnection = CreateOnDemandConnection())
                {
                    // The ID list is copied into a HashSet for the helper; a null list stays null
                    // rather than becoming an empty set.
                    HashSet<int> restrictToWindowSetIDHashSet = restrictToWindowSetIDs != null ? new HashSet<int>(restrictToWindowSetIDs) : null;

                    // Pruning follows the caller's flag here, whereas the wsid and location
                    // overloads always pass true.
                    return DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree, tokenID, pruneTreeNodesWithoutWindowsets, sSecurityXML, oDataConnection,
                         null /* dataProviderType */, m_eCurrentSchemaVersion, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper,
                         this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, restrictToWindowSetIDHashSet,
                         ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        } // End BuildProductTreeList()

        public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID,bool pruneTreeNodesWithoutWindowsets)
        {
            // The null is cast to List<int> so the call selects this four-argument overload rather
            // than the StackingInclusionFilterList one.
            return BuildProductTreeList(loadWindowsetsIntoTree, tokenID, pruneTreeNodesWithoutWindowsets, null as List<int>);
        }

        public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID)
        {
            // Defaults: no pruning and no windowset restriction.
            return BuildProductTreeList(loadWindowsetsIntoTree, tokenID, false, null as List<int>);
        }

        public ArrayList BuildProductTree(int wsid, bool loadWindowsetsIntoTree, int tokenID)
        {
            return BuildProductTreeList(wsid, loadWindowsetsIntoTree, tokenID).ToArrayList();
        }

        /// <summary>
        /// Limits the tree to the window sets that wsid includes in the standard Inclusions table,
        /// and always turns pruning on.
        /// </summary>
        public TreeNodeList BuildProductTreeList(int wsid, bool loadWindowsetsIntoTree, int tokenID)
        {
            lock (m_sLocker)
            {
                using (OnDemandConnection oMainCon = CreateOnDemandConnection())
                {
                    HashSet<int> includeWSIDs = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid), oMainCon, m_oCache, m_oCacheSettings);
                    return DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree, tokenID, true, sSecurityXML, oMainCon,
                        null, // dataProviderType
                        m_eCurrentSchemaVersion, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, includeWSIDs,
                        ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        } // End BuildProductTree


        public ArrayList BuildProductTree(int wsid, bool loadWindowsetsIntoTree, CustomLocation location, bool opp, int tokenID)
        {
            return BuildProductTreeList(wsid, loadWindowsetsIntoTree, location, opp, tokenID).ToArrayList();
        }

        /// <summary>
        /// Same as the wsid overload, but the set comes from CustomInclusions filtered by location,
        /// and opp reverses the direction as in GetInclusionsQuery.
        /// </summary>
        public TreeNodeList BuildProductTreeList(int wsid, bool loadWindowsetsIntoTree, CustomLocation location, bool opp, int tokenID)
        {
            lock (m_sLocker)
            {
                using (OnDemandConnection oMainCon = CreateOnDemandConnection())
                {
                    HashSet<int> includeWSIDs = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid, location, opp), oMainCon, m_oCache, m_oCacheSettings);

                    return DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree, tokenID, true, sSecurityXML, oMainCon,
                        null, // dataProviderType
                        m_eCurrentSchemaVersion, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, includeWSIDs,
                    ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        } // End BuildProductTree



        public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID, StackingInclusionFilterList filters)
        {
            // Pruning defaults to false, but the overload it calls turns pruning on whenever the
            // filters produce a set.
            return BuildProductTreeList(loadWindowsetsIntoTree, tokenID, filters, false);
        }

        public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID, StackingInclusionFilterList filters,bool pruneTreeNodesWithoutWindowsets)
        {
            lock (m_sLocker)
            {
                using (OnDemandConnection oMainCon = CreateOnDemandConnection())
                {
                    HashSet<int> includeWSIDs = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(filters), oMainCon, m_oCache, m_oCacheSettings);

                    // A non-null inclusion set turns pruning on regardless of the argument; a null
                    // set, from a null or empty filter list, leaves the caller's choice in place.
                    if (includeWSIDs != null) pruneTreeNodesWithoutWindowsets = true;

                    return DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree, tokenID, pruneTreeNodesWithoutWindowsets, sSecurityXML, oMainCon,
                        null, // dataProviderType
                        m_eCurrentSchemaVersion, m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode, m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, includeWSIDs,
                        ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, this.m_oCache, m_oCacheSettings);
                }
            }
        } // End BuildProductTreeList

        /// <summary>
        /// Shortest form: window sets are not loaded into the tree, and there is no pruning or
        /// restriction.
        /// </summary>
        public ArrayList BuildProductTree(int tokenID)
        {
            return BuildProductTree(false, tokenID);
        } // End BuildProductTree()

        public ArrayList BuildProductTree(int wsid, int tokenID)
        {
            // Window sets are not loaded into the tree; the call goes through the wsid overload,
            // which always prunes.
            return BuildProductTree(wsid, false, tokenID);
        }
        #endregion

        #region Includes

        /// <summary>
        /// Returns the IDs that wsid includes in the standard Inclusions table as boxed ints in an
        /// ArrayList, in the set's enumeration order.
        /// </summary>
        public ArrayList GetIncludes(int wsid)
        {
            using (OnDemandConnection mainCon = CreateOnDemandConnection())
            {
                ArrayList includeWSIDs = new ArrayList();

                // The query is built from an int and is never null here, so no null guard is used
                // on the result.
                foreach (int id in DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid), mainCon, m_oCache, m_oCacheSettings))
                {
                    includeWSIDs.Add(id);
                }

                return includeWSIDs;
            }
        }

        /// <summary>
        /// Returns the IDs that satisfy every filter at once, as a List&lt;int&gt;; the result is
        /// empty rather than null when no filters are given.
        /// </summary>
        public List<int> GetIncludes(StackingInclusionFilterList filters)
        {
            using (OnDemandConnection mainCon = CreateOnDemandConnection())
            {
                List<int> includeWSIDs = new List<int>();

                // An empty or null filter list makes the query null, and the null result of
                // RunInclusionsQuery then leaves the list empty.
                foreach (int id in DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(filters), mainCon, m_oCache, m_oCacheSettings) ?? new HashSet<int>())
                {
                    includeWSIDs.Add(id);
                }

                return includeWSIDs;
            }
        }


        /// <summary>
        /// Builds the query for the IDs directly included by lowerWSID; for example, lowerWSID 15
        /// gives a query ending in "where WindowSetID = 15".
        /// </summary>
        private string GetInclusionsQuery(int lowerWSID)
        {
            //NOTE: The "with (NOLOCK)" sections are placed on reads to permit dirty (non-committed) reads in the event
            //that the reads occur while writes are in progress.  This avoids SQL deadlock scenarios where both the reader
            //and writer would block waiting for the other to finish.  Since bulk import of data is primarily a read process
            //and BEFORE any HTTP connections can provide an own setting of data, this is a valid approach.
            return "select WindowSetIncluded from Inclusions with (NOLOCK) where WindowSetID = " + lowerWSID.ToString();
        }

        /// <summary>
        /// Convert.ToInt32 gives each enum's underlying number for the location test. For wsid 7
        /// with opp false, the query returns WindowSetIncluded where windowsetid is 7 and the
        /// location is the given one or Library. With opp true it returns WindowSetID where
        /// WindowSetIncluded is 7, turning "what 7 includes" into "what includes 7".
        /// </summary>
        private string GetInclusionsQuery(int wsid, CustomLocation location, bool opp)
        {
            if (opp)
            {
                return "select WindowSetID from CustomInclusions with (NOLOCK) where WindowSetIncluded = " + wsid.ToString() + " and (location = " + Convert.ToInt32(location).ToString() + " or location = " + Convert.ToInt32(CustomLocation.Library).ToString() + ")";
            }
            else
            {

                return "select WindowSetIncluded from CustomInclusions with (NOLOCK) where windowsetid = " + wsid.ToString() + " and (location = " + Convert.ToInt32(location).ToString() + " or location = " + Convert.ToInt32(CustomLocation.Library).ToString() + ")";
            }
        }

        private string GetInclusionsQuery(StackingInclusionFilterList filters)
        {
            // Null or empty filters produce null instead of SQL, and callers pass that null on as
            // the query.
            if (filters == null || filters.Count == 0) return null;

            // Every subquery names its single column WSID, so the join below can match on one name
            // whichever table column the value came from.
            List<string> subqueries = new List<string>(filters.Count);

            foreach (StackingInclusionFilter filter in filters)
            {
                string subQuery;

                // Left side: window sets that ExistingWSID includes, read either from the standard
                // table with no location test or from CustomInclusions limited to the NonLibrary
                // or Library locations.
                if (filter.Side == MullingSides.Left)
                {
                    if (filter.UseStandardInclusionsTable)
                    {
                        subQuery = "select WindowSetIncluded as WSID from Inclusions where WindowSetID = " + filter.ExistingWSID.ToString();
                    }
                    else
                    {
                        subQuery = "select WindowSetIncluded as WSID from CustomInclusions where (location = " + Convert.ToInt32(CustomLocation.NonLibrary).ToString() + " or location = " + Convert.ToInt32(CustomLocation.Library).ToString() + ") and WindowSetID = " + filter.ExistingWSID.ToString();
                    }
                }
                else if (filter.Side == MullingSides.Right)
                {
                    // Right side reverses the direction: window sets that include ExistingWSID,
                    // with the same table choice and location rule.
                    if (filter.UseStandardInclusionsTable)
                    {
                        subQuery = "select WindowSetID as WSID from Inclusions where WindowSetIncluded = " + filter.ExistingWSID.ToString();
                    }
                    else
                    {
                        subQuery = "select WindowSetID as WSID from CustomInclusions where (location = " + Convert.ToInt32(CustomLocation.NonLibrary).ToString() + " or location = " + Convert.ToInt32(CustomLocation.Library).ToString() + ") and WindowSetIncluded = " + filter.ExistingWSID.ToString();
                    }
                }
                else
                {
                    // Any other side reads only CustomInclusions, in the Left direction, limited
                    // to the Opposite or Library locations, and ignores
                    // UseStandardInclusionsTable.
                    subQuery = "select WindowSetIncluded as WSID from CustomInclusions where (location = " + Convert.ToInt32(CustomLocation.Opposite).ToString() + " or location = " + Convert.ToInt32(CustomLocation.Library).ToString() + ") and WindowSetID = " + filter.ExistingWSID.ToString();
                }

                subqueries.Add(subQuery);
            }

            if (subqueries.Count == 0) return null;
            if (subqueries.Count == 1) return subqueries[0];//A single subquery runs significantly faster without the join chain.

            // "t0" is the alias of the first subquery, and every join compares against it. That is
            // enough for an intersection, because a t0 row that reaches a join has already matched
            // every earlier subquery.
            string wsidColName = "t0";

            StringBuilder joinChain = new StringBuilder("(" + subqueries[0] + ") AS " + wsidColName);

            // For subqueries s0, s1 and s2: after i = 1 the text is "((s0) AS t0 INNER JOIN (s1)
            // AS inc1 ON t0.WSID = inc1.WSID)". At i = 2 one more "(" goes in front and " INNER
            // JOIN (s2) AS inc2 ON t0.WSID = inc2.WSID)" is appended.
            for (int i = 1; i < (subqueries.Count); i++)
            {
                // One "(" is prepended per join to balance the ")" appended at the end of this
                // iteration, so each join wraps all the earlier ones.
                joinChain.Insert(0, '(');

                string currColName = "inc" + i.ToString();

                joinChain.Append(" INNER JOIN (");
                joinChain.Append(subqueries[i]);
                joinChain.Append(") AS ");
                joinChain.Append(currColName);
                joinChain.Append(" ON ");
                joinChain.Append(wsidColName);
                joinChain.Append(".WSID = ");
                joinChain.Append(currColName);
                joinChain.Append(".WSID)");
            }

            // Only IDs present in every subquery survive. Repeated rows can appear in the SQL
            // result, but RunInclusionsQuery returns a HashSet, so each ID appears once.
            return "SELECT " + wsidColName + ".WSID FROM " + joinChain.ToString();
        }
        #endregion

        #region Classes

        /// <summary>
        /// When m_NoPkDLLs is set, a plain Windowset is returned and WSID and monikeranddll are
        /// ignored. Otherwise the class factory builds the object from the kind string, the ID as
        /// text, the moniker and the current brand.
        /// </summary>
        public object GetWindowSetClass(int WSID, string monikeranddll)
        {
            if (this.m_NoPkDLLs)
            {
                return new WeltaRia.Windowset();
            }
            return moClassFactory.GetObject("windowset", WSID.ToString(), monikeranddll, this.m_iCurrentBrandID);
        }

        /// <summary>
        /// Same pattern as GetWindowSetClass, using the "window" kind and a plain Window.
        /// </summary>
        public object GetWindowClass(int WID, string monikeranddll)
        {
            if (this.m_NoPkDLLs)
            {
                return new WeltaRia.Window();
            }
            return moClassFactory.GetObject("window", WID.ToString(), monikeranddll, this.m_iCurrentBrandID);
        }

        /// <summary>
        /// Returns a parametric object for Class, trying the PK data cache first, then
        /// oParametricCache, then the database. The object is either a clone or a freshly built
        /// instance, with properties filled from this instance. Null comes back when the database
        /// yields no row or, from Version40 on, an empty moniker.
        /// </summary>
        public object GetParametric(string Class)
        {
            lock (m_sLocker)
            {
                AParametric oParametric = null;
                PKCachedData oCache = this.GetPKDataCache();
                // The PK cache is not read while CreatingPKCache is true or when Class is null;
                // either case falls through to oParametricCache.
                if ((false == this.CreatingPKCache) && null != oCache && null != Class && oCache.ParametricCacheClass.ContainsKey(Class))
                {
                    // The cached instance is cloned with the library class before filling, so
                    // filling properties never changes what stays in the PK cache.
                    oParametric = oCache.ParametricCacheClass[Class].Clone(this.GetLibraryClass());
                    DataAccessStatic.FillParametricProperties(oParametric, this);
                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Parametric, Class, true, oParametric, m_oAppConfig, CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                }
                else
                {
                    // oParametricCache is keyed by Class.GetHashCode() rather than by the string
                    // itself.
                    oParametric = (AParametric)oParametricCache.GetData(Class.GetHashCode());
                    if (oParametric == null) //Try to get it from the DB, but no need to do this if we checked the cache above.
                    {
                        // From Version40 on, the moniker comes from a stored procedure; older
                        // schemas run a text query into a DataSet.
                        if (m_eCurrentSchemaVersion >= SchemaVersion.Version40)
                        {
                            string sMoniker = "";
                            string getMonikerQuery = "dbo.GetMonikerForParametric";
                            using (SqlConnection oConnection = GetSQLConnection())
                            {
                                using (SqlCommand oCommand = new SqlCommand(getMonikerQuery, oConnection))
                                {
                                    oCommand.CommandType = CommandType.StoredProcedure;
                                    oCommand.Parameters.AddWithValue("@Class", Class);
                                    using (SqlDataReader oDataReader = oCommand.ExecuteReader())
                                    {
                                        if (oDataReader.Read())
                                        {
                                            sMoniker = Convert.ToString(oDataReader["Moniker"]);
                                        }
                                    }
                                }
                                if (!string.IsNullOrEmpty(sMoniker))
                                {//Do not go get the class since the moniker is blank, most likely because of Excusions, so no need to waste resources trying.
                                    // GetParametricClass builds the object from the moniker, and
                                    // Class and Moniker are then set on it before its properties
                                    // are filled.
                                    oParametric = (AParametric)this.GetParametricClass(Class, sMoniker);
                                    oParametric.Class = Class;
                                    oParametric.Moniker = sMoniker;
                                    DataAccessStatic.FillParametricProperties(oParametric, this);
                                    //We clone it because the equals override uses Getattribute on the current obj so they need to be seperate instances.
                                    //JIRA-653 clone.
                                    oParametricCache.AddData(oParametric.Clone(), Class.GetHashCode());
                                    // The PK cache is updated only outside PK cache creation and
                                    // only when one exists. The ContainsKey test keeps Add from
                                    // being called for a Class that is already present.
                                    if (false == this.CreatingPKCache)
                                    {
                                        if (null != oCache)
                                        {
                                            DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Parametric, Class, false, oParametric, m_oAppConfig, CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                                            if (false == oCache.ParametricCacheClass.ContainsKey(Class))
                                            {
                                                //JIRA-653 Without the PK cache filled, hundreds of db connections are opened trying to get
                                                //the parametric data each and every time.
                                                oCache.ParametricCacheClass.Add(Class, oParametric.Clone());
                                                DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.Parametric, Class, oParametric, this.m_oAppConfig, this.m_iCurrentBrandID);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            // On older schemas the first row's Moniker is used without an empty
                            // check. The result is not added to oParametricCache, so it is found
                            // again only through the PK cache, when one exists.
                            String sQuery;
                            sQuery = "select Moniker from parametrics with (NOLOCK)  where class = @Class";
                            using (SqlConnection oConnection = GetSQLConnection())
                            {
                                using (SqlCommand oCommand = new SqlCommand(sQuery, oConnection))
                                {
                                    oCommand.Parameters.AddWithValue("@Class", Class);
                                    using (SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand))
                                    {
                                        DataSet oDS = new DataSet();
                                        // "Window" only names the DataSet table; the code reads it
                                        // back as Tables[0].
                                        oAdapter.Fill(oDS, "Window");
                                        if (oDS.Tables[0].Rows.Count > 0)
                                        {
                                            oParametric = (AParametric)this.GetParametricClass(Class, (String)oDS.Tables[0].Rows[0]["Moniker"]);
                                            oParametric.Class = Class;
                                            oParametric.Moniker = (String)oDS.Tables[0].Rows[0]["Moniker"];
                                            DataAccessStatic.FillParametricProperties(oParametric, this);
                                            if (false == this.CreatingPKCache)
                                            {
                                                if (null != oCache)
                                                {
                                                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Parametric, Class, false, oParametric, m_oAppConfig, CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                                                    oCache.ParametricCacheClass.Add(Class, oParametric.Clone());
                                                    DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.Parametric, Class, oParametric, this.m_oAppConfig, this.m_iCurrentBrandID);
                                                }
                                            }

                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // A hit in oParametricCache is cloned with the library class and refilled,
                        // as for PK cache hits, but no hit is logged.
                        oParametric = oParametric.Clone(this.GetLibraryClass());
                        DataAccessStatic.FillParametricProperties(oParametric, this);
                    }
                }
                // Null at this point means no moniker was found, or the database returned no row.
                return oParametric;
            }
        } // End GetParametric()


        #endregion
    }
}
