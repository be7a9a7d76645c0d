using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Data;
using TormeVex;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data {
	/// <summary>
	/// Returns data from a local database
	/// </summary>
	public partial class LocalDataAccess : IAppDataAccess {

		/// <summary>
		/// Gets the window sets from the local database. This override returns an ArrayList of all of the
		/// Window Sets for the given tree ID.
		/// </summary>
		/// <param name="TreeID">The tree to retrieve all of the window sets for.</param>
		/// <returns>The ArrayList of window sets for the given tree.</returns>
		public System.Collections.ArrayList GetWindowSets(int TreeID, int WSID) {
			return GetWindowSetImages(TreeID, WSID).ToArrayList();
		} // GetWindowSets()

		/// <summary>
		/// Gets the window sets from the local database. This override returns an ArrayList of all of the
		/// Window Sets for the given tree ID.
		/// </summary>
		/// <param name="TreeID">The tree to retrieve all of the window sets for.</param>
		/// <returns>The ArrayList of window sets for the given tree.</returns>
		public WindowSetImagesList GetWindowSetImages(int treeID, int wsid) {
			// Every public lookup takes m_oLocker, because the shared connection and the caches
			// are not guarded in any other way. The inclusions are resolved first, and they then
			// limit which images are returned.
			lock (m_oLocker) {
				HashSet<int> inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);

				return DataAccessStatic.GetWindowSetImages(
				   treeID,
				  inclusions,
				  true,
				  sSecurityXML,
				  m_ProviderType,
				  new OnDemandConnection(pplusConn),
				  m_oAppConfig,
				  UsedProductGroupObjectFilterTypes,
				  m_oProductGroupHelper,
				  ProductGroups,
				  oClientInfo,
				  oUser,
				  m_eWebContext,
				  m_sBizSegmentCode,
				  m_iCurrentBrandID,
				  m_bEnableTranslator,
				  m_oTranslator,
				  CurrentSchemaVersion,
				  ref m_FilteredWindowSetsCache,
				  CentralizedProductFilterRules,
				  m_oCache,
				  m_oCacheSettings);
			}
		}

		public WindowSetImagesList GetWindowSetImages(int treeID, int wsid, CustomLocation location, bool opp) {
			lock (m_oLocker) {
				HashSet<int> inclusions = DataAccessStatic.RunInclusionsQuery(
					GetInclusionsQuery(wsid, location, opp),
					new OnDemandConnection(pplusConn),
					m_oCache,
					m_oCacheSettings);

				return DataAccessStatic.GetWindowSetImages(
				  treeID,
				  inclusions,
				  true,
				  sSecurityXML,
				  m_ProviderType,
				  new OnDemandConnection(pplusConn),
				  m_oAppConfig,
				  UsedProductGroupObjectFilterTypes,
				  m_oProductGroupHelper,
				  ProductGroups,
				  oClientInfo,
				  oUser,
				  m_eWebContext,
				  m_sBizSegmentCode,
				  m_iCurrentBrandID,
				  m_bEnableTranslator,
				  m_oTranslator,
				  CurrentSchemaVersion,
				  ref m_FilteredWindowSetsCache,
				  CentralizedProductFilterRules,
				  m_oCache,
				  m_oCacheSettings);
			}
		}

		public WindowSetImagesList GetWindowSetImages(int treeID, StackingInclusionFilterList filters) {
			lock (m_oLocker) {
				HashSet<int> inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(filters), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);

				return DataAccessStatic.GetWindowSetImages(
				  treeID,
				  inclusions,
				  true,
				  sSecurityXML,
				  m_ProviderType,
				  new OnDemandConnection(pplusConn),
				  m_oAppConfig,
				  UsedProductGroupObjectFilterTypes,
				  m_oProductGroupHelper,
				  ProductGroups,
				  oClientInfo,
				  oUser,
				  m_eWebContext,
				  m_sBizSegmentCode,
				  m_iCurrentBrandID,
				  m_bEnableTranslator,
				  m_oTranslator,
				  CurrentSchemaVersion,
				  ref m_FilteredWindowSetsCache,
				  CentralizedProductFilterRules,
				  m_oCache,
				  m_oCacheSettings);
			}
		}

		/// <summary>
		/// Gets the latest version number from the version table.
		/// </summary>
		/// <returns>The version number.</returns>
		public int GetLatestPKVersionNumber() {
			lock (m_oLocker) {
				// First we initialize local variables
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetLatestPKVersionNumber");
				// If the version table has no rows, this falls back to version 1.
				int iVersionNumber = 1;

				// Now we get the commands text and assign it to oCommand
				string sSQLCommand = "select currentversion from version";
				using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQLCommand, pplusConn)) {
					oCommand.CommandType = System.Data.CommandType.Text;

					using (System.Data.Common.DbDataReader oReader = (System.Data.Common.DbDataReader)oCommand.ExecuteReader()) {
						if (oReader.Read()) iVersionNumber = oReader.GetInt32(0);
					}
				} // using
				
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return iVersionNumber;
			}
		}

		/// <summary>
		/// Gets the window sets from the local database. This override returns an ArrayList of all of the
		/// Window Sets for the given tree ID.
		/// </summary>
		/// <param name="TreeID">The tree to retrieve all of the window sets for.</param>
		/// <returns>The ArrayList of window sets for the given tree.</returns>
		public System.Collections.ArrayList GetWindowSets(int TreeID) {
			// The lock is re-entrant for the same thread, so nesting it with the lock inside
			// GetWindowSetImages cannot deadlock.
			lock (m_oLocker) {
				return GetWindowSetImages(TreeID).ToArrayList();
			}
		} // GetWindowSets()

		/// <summary>
		/// Gets the window sets from the local database. This override returns an ArrayList of all of the
		/// Window Sets for the given tree ID.
		/// </summary>
		/// <param name="TreeID">The tree to retrieve all of the window sets for.</param>
		/// <returns>The ArrayList of window sets for the given tree.</returns>
		public WindowSetImagesList GetWindowSetImages(int TreeID) {
			lock (m_oLocker) {
				// A null inclusion set means no stacking restriction, so all window sets in the
				// tree are returned.
				return DataAccessStatic.GetWindowSetImages(
					TreeID,
					null,
					true,
					sSecurityXML,
					m_ProviderType,
					new OnDemandConnection(pplusConn),
					m_oAppConfig,
					UsedProductGroupObjectFilterTypes,
					m_oProductGroupHelper,
					ProductGroups,
					oClientInfo,
					oUser,
					m_eWebContext,
					m_sBizSegmentCode,
					m_iCurrentBrandID,
					m_bEnableTranslator,
					m_oTranslator,
					CurrentSchemaVersion,
					ref m_FilteredWindowSetsCache,
					CentralizedProductFilterRules,
					m_oCache,
					m_oCacheSettings);
			} // lock
		} // GetWindowSets()

		/// <summary>
		/// Retrieves the WindowSet image.
		/// </summary>
		/// <param name="WSID">The WSID as an int.</param>
		/// <returns>The image as a byte array</returns>
		public byte[] GetWindowSetImage(int WSID) {
			lock (m_oLocker) {
				return DataAccessStatic.GetWindowSetImage(pplusConn, WSID, false);
			}
		} // GetWindowSetImage()

		/// <summary>
		/// Tells us whether or not the window sets quickcodes are all at the ProductsCategories root level instead of
		/// being based on their associated ProductCategory mapping
		/// </summary>
		/// <returns>True if the WindowSet quickcode is hidden under the product categories hierarchy</returns>
		public bool IsWindowSetsQuickcodesAtRoot() {
			lock (m_oLocker) {
				return DataAccessStatic.IsWindowSetsQuickcodesAtRoot(
					pplusConn,
					false,
					m_eCurrentSchemaVersion,
					oClientInfo,
					oUser,
					m_eWebContext,
					ref m_FilteredWindowSetsCache,
					CentralizedProductFilterRules,
					m_ProviderType,
					m_oCache,
					m_oCacheSettings);
			}
		} // IsWindowSetsQuickcodesAtRoot()

		/// <summary>
		/// Retrieves the product category tree nodes from the database.
		/// </summary>
		/// <returns>The list of product category tree nodes.</returns>
		public TreeNodeList GetProductCategoryNodes() {
			lock (m_oLocker) {
				return DataAccessStatic.GetProductCategoryNodes(
					pplusConn,
					false,
					m_eCurrentSchemaVersion,
					m_bEnableTranslator,
					m_oTranslator,
					ConfiguratorImagesPath,
					CurrentBrandID);
			}
		} // GetProductCategoryNodes()

		/// <summary>
		/// Retrieves the mappings of window sets to retail product categories. This is used in building the PartInfoTree
		/// and the AttributeSet mappings.
		/// </summary>
		/// <returns>Returns a list of tree nodes holding the TreeIDs/CategoryIDs</returns>
		public TreeNodeList GetWindowSetsToRetailProductCategories() {
			lock (m_oLocker) {
				Dictionary<int, List<RetailProductCategoryMapping>> dict = GetRetailProductCategoryMappings();
				var retList = new TreeNodeList();
				// The dictionary keys are ignored, and every mapping list is flattened into a
				// single node list.
				foreach (List<RetailProductCategoryMapping> mappings in dict.Values) {
					retList.AddRange(
						mappings.Select(x => {
							var node = new NormalTreeNode {
								Tag = x.WindowSetID,
								PartTreeNodeID = x.CategoryID
							};
							((TreeNode)node).ID = x.TreeID;
							return node as TreeNode;
						})
						.ToList());
				}
				return retList;
			}
		} // GetWindowSetsToRetailProductCategories()

		/// <summary>
		/// Retrieves the mappings of window sets to retail product categories. This is used in building the PartInfoTree
		/// and the AttributeSet mappings.
		/// </summary>
		/// <returns>Returns the mappings of window sets to retail product categories</returns>
		public Dictionary<int, List<RetailProductCategoryMapping>> GetRetailProductCategoryMappings() {
			lock (m_oLocker) {
				// The result is loaded once and kept for the life of this instance. Callers get
				// the shared dictionary, not a copy, so changing it changes what every later
				// caller sees.
				if (m_oRetailProductCategoryCache == null) {
					m_oRetailProductCategoryCache = DataAccessStatic.GetRetailProductCategoryMappings(
						pplusConn,
						false,
						m_eCurrentSchemaVersion);
				}
				return m_oRetailProductCategoryCache;
			}
		} // GetRetailProductCategoryMappings()

		/// <summary>
		/// This function provides the Configurators with a Marketing Descriptive Text for the specified TreeNodeID
		/// </summary>
		public List<string> LoadMarketingTextForNode(int nodeID, InTreeTypes nodeType) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadMarketingTextForNode");
				List<string> retVal = DataAccessStatic.LoadMarketingTextForTreeNode(
					nodeID,
					nodeType,
					new OnDemandConnection(pplusConn),
					m_eCurrentSchemaVersion,
					m_oAppConfig.EnableMarketingText,
					m_bEnableTranslator,
					m_oTranslator,
					m_oCache,
					m_oCacheSettings);

				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return retVal;
			}
		} // LoadMarketingTextForNode()

		/// <summary>
		/// Returns an ArrayList of the NumberWide information for the given WindowSetID.
		/// </summary>
		/// <param name="WindowSetID">The Window Set ID.</param>
		/// <returns>The ArrayList of available NumberWide windows.</returns>
		public ArrayList GetWindowSetNumberWide(int WindowSetID) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetNumberWide");
				// A simple method that returns the NumberWide integers associated with a window set id
				DataSet oDs;
				ArrayList retVal = new ArrayList();
				using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, "select NumberWide.numberwide FROM NumberWide INNER JOIN WindowSets ON NumberWide.WindowSetID = WindowSets.WindowSetID where windowsets.windowsetid = " + WindowSetID.ToString(), pplusConn)) {
					oCommand.CommandType = System.Data.CommandType.Text;

					using (System.Data.Common.DbDataAdapter oDAO = DBFactory.GetDataAdapter(m_ProviderType, oCommand)) {
						oDs = new DataSet();
						oDAO.Fill(oDs);
						// With no rows, an empty list is returned, never null. The count check
						// only skips an empty loop.
						if (oDs.Tables[0].Rows.Count > 0) {
							foreach (DataRow dr in oDs.Tables[0].Rows) {
								retVal.Add(Convert.ToInt32(dr["NumberWide"]));
							}
						}
					}
				}
				return retVal;
			}
		} // GetWindowSetNumberWide()


		/// <summary>
		/// Builds a full Product Tree
		/// </summary>
		/// <param name="loadWindowsetsIntoTree">Determines if the Window sets get loaded into the Tree.</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree ArrayList</returns>
		public System.Collections.ArrayList BuildProductTree(bool loadWindowsetsIntoTree, int tokenID) {
			return BuildProductTreeList(loadWindowsetsIntoTree, tokenID).ToArrayList();
		} // BuildProductTree()

		/// <summary>
		/// Builds a full Product Tree
		/// </summary>
		/// <param name="loadWindowsetsIntoTree">Determines if the Window sets get loaded into the Tree.</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree list</returns>
		public TreeNodeList BuildProductTreeList(
			bool loadWindowsetsIntoTree,
			int tokenID,
			bool pruneTreeNodesWithoutWindowsets,
			List<int> restrictToWindowSetIDs) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "BuildProductTreeList");

				// A null list means no restriction, which is different from an empty list that
				// would filter everything out.
				HashSet<int> windowsetFilter = restrictToWindowSetIDs == null ? null : new HashSet<int>(restrictToWindowSetIDs);

				// Next we return a new Product Tree
				TreeNodeList retVal = DataAccessStatic.BuildProductTreeList(
					loadWindowsetsIntoTree,
					tokenID,
					pruneTreeNodesWithoutWindowsets,
					sSecurityXML,
					new OnDemandConnection(pplusConn),
					m_ProviderType,
					m_eCurrentSchemaVersion,
					m_oAppConfig,
					UsedProductGroupObjectFilterTypes,
					m_oProductGroupHelper,
					ProductGroups,
					oClientInfo,
					oUser,
					m_eWebContext,
					m_sBizSegmentCode,
					m_iCurrentBrandID,
					m_bEnableTranslator,
					m_oTranslator,
					windowsetFilter,
					ref m_FilteredWindowSetsCache,
					CentralizedProductFilterRules,
					m_oCache,
					m_oCacheSettings);

				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return retVal;
			}
		} // BuildProductTreeList()

        /// <summary>
        /// Builds a full Product Tree
        /// </summary>
        /// <returns>Full product tree. If pruneTreeNodesWithoutWindowsets is true, it will get rid of all tree nodes that do not have any window sets underneath it</returns>
		public TreeNodeList BuildProductTreeList(
			bool loadWindowsetsIntoTree,
			int tokenID,
			bool pruneTreeNodesWithoutWindowsets) {
			return BuildProductTreeList(
				loadWindowsetsIntoTree,
				tokenID,
				pruneTreeNodesWithoutWindowsets,
				null);
		} // BuildProductTreeList()

        /// <summary>
        /// Builds a full Product Tree
        /// </summary>
        /// <param name="loadWindowsetsIntoTree">Determines if the Window sets get loaded into the Tree.</param>
        /// <param name="tokenID">The token ID.</param>
        /// <returns>The Product tree list</returns>
		public TreeNodeList BuildProductTreeList(
			bool loadWindowsetsIntoTree,
			int tokenID) {
			return BuildProductTreeList(
				loadWindowsetsIntoTree,
				tokenID,
				false,
				null);
		} // BuildProductTree()

		/// <summary>
		/// Builds the product tree, but filters window sets based upon the window set inclusions passed into the function
		/// from a stacking connecting point.
		/// </summary>
		/// <param name="wsid">The ID of the existing window set* in the stacking connecting point</param>
		/// <param name="loadWindowsetsIntoTree">Determines if the window sets get loaded into the Tree</param>
		/// <param name="location">Determines the location specified for the window-set/new window set for this connecting point</param>
		/// <param name="opp">Ordering Permutation Preserved flag. <b>*If this is true</b>, this method presumes the window set ID
		/// you've sent in is the new window set - that changes the inclusion list to determine which window sets go in this new
		/// window set tree.</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree ArrayList</returns>
		public System.Collections.ArrayList BuildProductTree(int wsid, bool loadWindowsetsIntoTree, CustomLocation location, bool opp, int tokenID) {
			return BuildProductTreeList(wsid, loadWindowsetsIntoTree, location, opp, tokenID).ToArrayList();
		} // BuildProductTree()

		/// <summary>
		/// Builds the product tree, but filters window sets based upon the window set inclusions passed into the function
		/// from a stacking connecting point.
		/// </summary>
		/// <param name="wsid">The ID of the existing window set* in the stacking connecting point</param>
		/// <param name="loadWindowsetsIntoTree">Determines if the window sets get loaded into the Tree</param>
		/// <param name="location">Determines the location specified for the window-set/new window set for this connecting point</param>
		/// <param name="opp">Ordering Permutation Preserved flag. <b>*If this is true</b>, this method presumes the window set ID
		/// you've sent in is the new window set - that changes the inclusion list to determine which window sets go in this new
		/// window set tree.</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree list</returns>
		public TreeNodeList BuildProductTreeList(int wsid, bool loadWindowsetsIntoTree, WeltaRia.CustomLocation location, bool opp, int tokenID) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "BuildProductTreeList");
				// Stacking trees are always built with pruning on, so only categories that hold an
				// allowed window set appear.
				var inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid, location, opp), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);
				TreeNodeList retVal = DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree,
						tokenID, true, sSecurityXML, new OnDemandConnection(pplusConn), m_ProviderType, m_eCurrentSchemaVersion, m_oAppConfig,
						UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode,
						m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, inclusions, ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, m_oCache, m_oCacheSettings);
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return retVal;
			}
		} // BuildProductTreeList()

		/// <summary>
		/// Builds the product tree, but filters  window sets based upon the window set inclusions specified by the stacking inclusion filter.
		/// Stacking and opp dealt with differently.
		/// </summary>
		/// <param name="loadWindowsetsIntoTree">Determines if the window sets get loaded into the Tree</param>
		/// <param name="filters">List of stacking inclusion filters</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree list</returns>
		public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID, StackingInclusionFilterList filters) {
			return BuildProductTreeList(
				loadWindowsetsIntoTree,
				tokenID,
				filters,
				false);
		} // BuildProductTreeList()

		/// <summary>
		/// Builds the product tree, but filters  window sets based upon the window set inclusions specified by the stacking inclusion filter.
		/// Stacking and opp dealt with differently.
		/// </summary>
		/// <param name="loadWindowsetsIntoTree">Determines if the window sets get loaded into the Tree</param>
		/// <param name="filters">List of stacking inclusion filters</param>
		/// <param name="tokenID">The token ID.</param>
		/// <param name="pruneTreeNodesWithoutWindowsets">Keeps window sets from being brought in unless the tree nodes have at least one window set in them</param>
        /// <returns>The product tree list</returns>
		public TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID, StackingInclusionFilterList filters, bool pruneTreeNodesWithoutWindowsets) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "BuildProductTreeList");
				// A null query or an empty result can leave the inclusions as null. In that case
				// nothing is filtered, and the caller's prune flag is kept.
				var inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(filters), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);

				// if we don't actually find a bunch of window sets, null will come back and we want to make sure we set this guy to true so we don't just return a single root node.
				if (inclusions != null) {
					pruneTreeNodesWithoutWindowsets = true;
				}

				TreeNodeList retVal = DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree,
						tokenID, pruneTreeNodesWithoutWindowsets, sSecurityXML, new OnDemandConnection(pplusConn), m_ProviderType,
						m_eCurrentSchemaVersion, m_oAppConfig, UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups,
						oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode,
						m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, inclusions, ref m_FilteredWindowSetsCache,
						CentralizedProductFilterRules,
						m_oCache,
						m_oCacheSettings);
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return retVal;
			}
		} // BuildProductTreeList()

		/// <summary>
		/// Builds the product tree, but filters window sets based upon the window set inclusions passed into the function
		/// from a stacking connecting point.
		/// </summary>
		/// <param name="wsid">The ID of the existing window set* in the stacking connecting point</param>
		/// <param name="loadWindowsetsIntoTree">Determines if the window sets get loaded into the Tree</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree ArrayList</returns>
		public System.Collections.ArrayList BuildProductTree(int wsid, bool loadWindowsetsIntoTree, int tokenID) {
			return BuildProductTreeList(wsid, loadWindowsetsIntoTree, tokenID).ToArrayList();
		} // BuildProductTree()

		/// <summary>
		/// Builds the product tree, but filters window sets based upon the window set inclusions passed into the function
		/// from a stacking connecting point.
		/// </summary>
		/// <param name="wsid">The ID of the existing window set* in the stacking connecting point</param>
		/// <param name="loadWindowsetsIntoTree">Determines if the window sets get loaded into the Tree</param>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree list</returns>
		public TreeNodeList BuildProductTreeList(int wsid, bool loadWindowsetsIntoTree, int tokenID) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "BuildProductTreeList");
				var inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);
				TreeNodeList retVal = DataAccessStatic.BuildProductTreeList(loadWindowsetsIntoTree,
						tokenID, true, sSecurityXML, new OnDemandConnection(pplusConn), m_ProviderType, m_eCurrentSchemaVersion, m_oAppConfig,
						UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, oClientInfo, oUser, m_eWebContext, m_sBizSegmentCode,
						m_iCurrentBrandID, m_bEnableTranslator, m_oTranslator, inclusions, ref m_FilteredWindowSetsCache, CentralizedProductFilterRules, m_oCache, m_oCacheSettings);
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return retVal;
			}
		} // BuildProductTree()

		/// <summary>
		/// Builds a full Product Tree
		/// </summary>
		/// <param name="tokenID">The token ID.</param>
		/// <returns>The Product tree ArrayList</returns>
		public System.Collections.ArrayList BuildProductTree(int tokenID) {
			return BuildProductTree(false, tokenID);
		} // BuildProductTree()
		/// <summary>
		/// Returns a desired PKLibraryID via The Name field of the DataBase
		/// </summary>
		/// <param name="Name">The Name of the Library.</param>
		/// <returns>The ID that was the PK.  Returns 0 if not found.</returns>
		public int GetPKLibraryID(string Name) {
			// Returns 0 when no library has that name. If names repeat, only the first row read is
			// used. The name parameter is capped at 64 characters.
			lock (m_oLocker) {
				int retVal = 0;
				string sSQLCommand = "select ID from PKlibrary where name = @Name";
				using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQLCommand, pplusConn)) {
					oCommand.CommandType = System.Data.CommandType.Text;
					DBFactory.AddParameterUnicodeString(oCommand, "@Name", Name, 64, false);

					using (System.Data.Common.DbDataReader oReader = (System.Data.Common.DbDataReader)oCommand.ExecuteReader()) {
						if (oReader.Read()) retVal = oReader.GetInt32(0);
					}
				}	// using
				return retVal;
			}
		} // GetPKLibraryID()

		/// <summary>
		/// Builds the product tree filtered by the inclusions of the given window set.
		/// </summary>
		/// <param name="WSID">The windowset Object Id to build from.</param>
		public System.Collections.ArrayList BuildProductTree(int WSID, int TokenID) {
			return BuildProductTree(WSID, false, TokenID);
		} // BuildProductTree()

		public System.Collections.ArrayList GetIncludes(int wsid) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetIncludes");
				ArrayList oWSIDList = new ArrayList();

				var inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(wsid), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);
				// A null result from the inclusions query leaves the list empty.
				foreach (int wsID in inclusions ?? Enumerable.Empty<int>()) {
					oWSIDList.Add(wsID);
				} // foreach

				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return oWSIDList;
			}
		} // GetIncludes()

		/// <summary>
		/// Builds a list of window sets that should appear inside the specified window set.
		/// </summary>
		/// <param name="filters">Determines whether the inclusion signs are flipped or if normal mulling rules are applied</param>
		/// <returns>The list of window sets that should appear, or null if no window sets should appear.</returns>
		public System.Collections.Generic.List<int> GetIncludes(StackingInclusionFilterList filters) {
			lock (m_oLocker) {
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetIncludes");
				List<int> oWSIDList = new List<int>();

				var inclusions = DataAccessStatic.RunInclusionsQuery(GetInclusionsQuery(filters), new OnDemandConnection(pplusConn), m_oCache, m_oCacheSettings);
				// With an empty or null filter list the query is null, and a null result from
				// RunInclusionsQuery leaves the list empty.
				foreach (int wsID in inclusions ?? Enumerable.Empty<int>()) {
					oWSIDList.Add(wsID);
				} // foreach

				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return oWSIDList;
			}
		} // GetIncludes()

		/// <summary>
		/// Gets an SQL query that selects the window set inclusions from the Inclusions table.
		/// </summary>
		/// <param name="lowerWSID">The window set to get all of the inclusions for (so, used if this is on the inside of mullings)</param>
		/// <returns>A query for the window set inclusions</returns>
		private string GetInclusionsQuery(int lowerWSID) {
			// The ID is an int, so concatenating it into the SQL text cannot add quotes or SQL of
			// its own.
			string exec = @"select WindowSetIncluded from Inclusions where windowsetid = " + lowerWSID.ToString();
			return exec;
		} // GetInclusionsQuery()

		/// <summary>
		/// When opp is true, the direction of the lookup is reversed. It returns the window sets
		/// that list wsid as included, not the sets that wsid includes. In both directions, rows
		/// tagged LOCATION_BOTH match any requested location.
		/// </summary>
		private string GetInclusionsQuery(int wsid, CustomLocation location, bool opp) {
			if (opp) {
				string execGetMemberWSList = @"select WindowSetID from CustomInclusions where WindowSetIncluded = " + wsid.ToString()
						+ " and (location = " + Convert.ToInt32(location).ToString() + " or location = "
						+ Convert.ToInt32(CustomLocation.LOCATION_BOTH).ToString() + ")";
				return execGetMemberWSList;
			} else {
				string execGetMemberWSList = @"select WindowSetIncluded from CustomInclusions where windowsetid = " + wsid.ToString()
						+ " and (location = " + Convert.ToInt32(location).ToString() + " or location = "
						+ Convert.ToInt32(CustomLocation.LOCATION_BOTH).ToString() + ")";
				return execGetMemberWSList;
			}
		} // GetInclusionsQuery()

		/// <summary>
		/// Builds one query whose rows are the window set IDs allowed by every filter at once. With
		/// no filters it returns null, and the inclusions lookup then receives a null query. Each
		/// filter gives one sub-select whose single column is aliased WSID, so that the sub-selects
		/// can be joined on that column.
		/// </summary>
		private string GetInclusionsQuery(StackingInclusionFilterList filters) {
			if (filters == null || filters.Count == 0) {
				return null;
			}
			List<string> table_select = new List<string>(filters.Count);

			foreach (StackingInclusionFilter filter in filters) {
				string table_instance;
				// using normal mulling rules rather than flipping the inclusion signs.
				// inside window set ID and location are immediate make the inclusion list
				if (filter.Side == MullingSides.mInside) {
					if (filter.UseStandardInclusionsTable) {
						table_instance = @"select WindowSetIncluded as WSID from Inclusions where WindowSetID = " + filter.ExistingWSID.ToString();
					} else {
						// its a stacking connection on this outside of this window so get inclusions
						// on the inside of this window set for the location specified
						table_instance = @"select WindowSetIncluded as WSID from CustomInclusions where (location = "
													+ Convert.ToInt32(CustomLocation.LOCATION_INSIDE).ToString() + " or location = "
													+ Convert.ToInt32(CustomLocation.LOCATION_BOTH).ToString()
													+ ") and WindowSetID = " + filter.ExistingWSID.ToString();
					}

				} else if (filter.Side == MullingSides.mOutside) {
					if (filter.UseStandardInclusionsTable) {
						table_instance = @"select WindowSetID as WSID from Inclusions where WindowSetIncluded = " + filter.ExistingWSID.ToString();
					} else {
						// its a stacking connection on this inside of this window so get inclusions
						// on the outside of this window set for the location specified
						table_instance = @"select WindowSetID as WSID from CustomInclusions where (location = "
													+ Convert.ToInt32(CustomLocation.LOCATION_INSIDE).ToString() + " or location = "
													+ Convert.ToInt32(CustomLocation.LOCATION_BOTH).ToString()
													+ ") and WindowSetIncluded = " + filter.ExistingWSID.ToString();
					}
				} else {
					table_instance = @"select WindowSetIncluded as WSID from CustomInclusions where (location = "
																		+ Convert.ToInt32(CustomLocation.LOCATION_OUTSIDE).ToString() + " or location = "
																		+ Convert.ToInt32(CustomLocation.LOCATION_BOTH).ToString()
																		+ ") and WindowSetID = " + filter.ExistingWSID.ToString();
				}

				// Add table for intersection
				table_select.Add(table_instance);
			}

			// This cannot be reached while every filter adds exactly one sub-select. It keeps the
			// method returning null rather than malformed SQL if a branch ever adds nothing.
			if (table_select.Count == 0) {
				return null;
			}

			// A single filter needs no join, so its sub-select is returned as is. Its column is
			// still named WSID.
			if (table_select.Count == 1) {
				return table_select[0];
			}

			// Sub-selects are intersected by inner joining each one to the first on WSID. With
			// three filters the text becomes "SELECT t0.WSID FROM ((A) AS t0 INNER JOIN (B) AS
			// inc1 ON t0.WSID = inc1.WSID) INNER JOIN (C) AS inc2 ON t0.WSID = inc2.WSID)". An ID
			// survives only if it appears in A, B and C.
			string t0_alias = "t0";
			StringBuilder table_block = new StringBuilder("(" + table_select[0] + ") AS " + t0_alias);
			for (int i = 1; i < table_select.Count; i++) {
				// produce ((t0 INNER JOIN inc1 ON t0.WSID = inc1.WSID) INNER JOIN inc2 ON t0.WSID = inc2.WSID) ...
				table_block.Insert(0, '(');
				string instance_name = "inc" + i.ToString();
				table_block.Append(" INNER JOIN (");
				table_block.Append(table_select[i]);
				table_block.Append(") AS ");
				table_block.Append(instance_name);
				table_block.Append(" ON ");
				table_block.Append(t0_alias);
				table_block.Append(".WSID = ");
				table_block.Append(instance_name);
				table_block.Append(".WSID)");
			}
			return "SELECT " + t0_alias + ".WSID FROM " + table_block.ToString();
		} // GetInclusionsQuery()

		private void VerifyDataBase(string sDataBasePath) {
			if (!System.IO.File.Exists(sDataBasePath))
				throw new System.IO.FileNotFoundException("Database " + sDataBasePath + " is missing");
		} // VerifyDataBase()

		/// <summary>
		/// This checks whether the Dimensions table can be queried at all. An empty table still
		/// counts as usable, because ExecuteScalar returns null without throwing. Only provider
		/// errors, such as a missing table, leave the result true. Other exception types still
		/// propagate.
		/// </summary>
		public bool CannotUseDBDriven() {
			bool cannotUse = true;
			string select = "SELECT ";
			// MsSql
			if (m_ProviderType == DataProviderType.MsSqlServer) {
				select += "TOP 1 ";
			}
			select += "DimensionID From Dimensions";
			if (m_ProviderType == DataProviderType.SqLite) {
				select += " LIMIT 1";
			}
			using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, select, pplusConn)) {
				try {
					oCommand.ExecuteScalar();
					// This should only occur if there are Dimensions in the table
					cannotUse = false;
				} catch (System.Data.OleDb.OleDbException) {

				} catch (System.Data.SQLite.SQLiteException) {

				}
			}
			return cannotUse;
		} // CannotUseDBDriven()

		public string AppDomainPrivatePath {
			get {
				lock (m_oLocker) {
					return privatepath;
				}
			}
			// Each time the path is set, it is also added to the private bin paths, so assemblies
			// there can be resolved.
			set {
				lock (m_oLocker) {
					privatepath = value;
					CommonLibrary.PrivateBinPathManager.AddPrivateBinPath(privatepath);
				}
			}
		}

		/// <summary>
		/// Used in getting the window Set Class Object With all inclusions/exclusions calculated given the WSID.
		/// </summary>
		/// <param name="WSID">requested windowSet id.</param>
		/// <returns>The window set object</returns>
		public object GetWindowSetClass(int WSID, string monikeranddll) {
			// Get the object back from the class factory
			return moClassFactory.GetObject("windowset", WSID.ToString(), monikeranddll, m_iCurrentBrandID);
		} // GetWindowSetClass()

		private SystemSettingList GetWindowSetSystemSettings(int WSID) {
			DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetSystemSettings");
			SystemSettingList tmpList = DataAccessStatic.GetWindowSetSystemSettings(WSID, this.m_eCurrentSchemaVersion,
					false, this.pplusConn);
			DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
			return tmpList;
		} // GetWindowSetSystemSettings()

		/// <summary>
		/// This routine will load the available dimensions for the given window.
		/// </summary>
		/// <param name="window">The window to load the dimensions into.</param>
		private void LoadWindowDimensions(AWindow window) {
			DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadWindowDimensions");
			// First we load the dimension collection
			WeltaRia.DimensionList dims = new WeltaRia.DimensionList();
			string SQLCommand = "select WindowDimensions.*, WindowsToDimensions.DefinesStandard ";
			SQLCommand += "FROM WindowDimensions INNER JOIN WindowsToDimensions ON WindowDimensions.DimensionID = WindowsToDimensions.DimensionID ";
			SQLCommand += "where WindowsToDimensions.WindowID = " + window.WID.ToString() + " ";
			SQLCommand += "order by DimensionOrder";
			using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, SQLCommand, pplusConn)) {
				oCommand.CommandType = System.Data.CommandType.Text;
				using (System.Data.Common.DbDataReader oReader = (System.Data.Common.DbDataReader)oCommand.ExecuteReader()) {
					while (oReader.Read()) {
						WeltaRia.Dimension dim = LoadDimensionReader(oReader, TranslationTables.eWindowTranslations, true);
						// DefinesStandard is stored as a number. Only 1 counts as true, and any
						// other value, including 2, reads as false. A null value would throw here.
						dim.DefinesStandard = Convert.ToInt32(oReader["DefinesStandard"]) == 1;
						dims.Add(dim);
					} // while
				}
			} // using
			
			// Answers are loaded after the reader closes, because they use the same connection.
			DataAccessStatic.LoadDimensionAnswers(window.WID, dims, TranslationTables.Window_Dimensions, false, pplusConn, this.m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);

			window.Dimensions = dims;
			DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
		} // LoadWindowDimensions()

		/// <summary>
		/// Gets the local dimensions for the window set.
		/// </summary>
		/// <param name="WSID">The window set id to get the dimensions for.</param>
		/// <returns>The dimension list</returns>
		private DimensionList GetWindowSetDimensions(int WSID) {
			// First we load the dimension collection
			WeltaRia.DimensionList dims = new WeltaRia.DimensionList();
			string SQLCommand = "select Dimensions.* FROM Dimensions INNER JOIN WindowSetsToDimensions";
			SQLCommand += " as wstd ON Dimensions.DimensionID = wstd.DimensionID WHERE wstd.WindowSetID = ";
			SQLCommand += WSID.ToString() + " order by DimensionOrder";
			using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, SQLCommand, pplusConn)) {
				using (System.Data.Common.DbDataReader oReader = (System.Data.Common.DbDataReader)oCommand.ExecuteReader()) {
					while (oReader.Read()) {
						dims.Add(LoadDimensionReader(oReader, TranslationTables.eWSDimensionTranslations, false));
					}
				}
			} // using

			// The dimension rows must be read before the answers are attached. Dimension order
			// follows DimensionOrder.
			DataAccessStatic.LoadDimensionAnswers(WSID, dims, TranslationTables.Dimensions, false, pplusConn, this.m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);
			return dims;
		} // GetWindowSetDimensions()

		/// <summary>
		/// This routine will load the available dimensions for the given window set group.
		/// </summary>
		private void LoadWindowGroupDimensions(AWindowGroup oWG) {
			// First we load the dimension collection
			WeltaRia.DimensionList dims = new WeltaRia.DimensionList();
			string SQLCommand = "select WindowGroupDimensions.* FROM WindowGroupDimensions INNER JOIN WindowGroupsToDimensions";
			// The group ID is fixed at 1 here and for the answers below, and the oWG argument only
			// receives the result.
			SQLCommand += " as wgtd ON WindowGroupDimensions.DimensionID = wgtd.DimensionID WHERE wgtd.WindowGroupID = 1";
			SQLCommand += " order by DimensionOrder";
			using (System.Data.Common.DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, SQLCommand, pplusConn)) {
				using (System.Data.Common.DbDataReader oReader = (System.Data.Common.DbDataReader)oCommand.ExecuteReader()) {
					while (oReader.Read()) {
						dims.Add(LoadDimensionReader(oReader, TranslationTables.eWGDimensionTranslations, false));
					} // while
				}
			} // using

			DataAccessStatic.LoadDimensionAnswers(1, dims, TranslationTables.eWGDATranslations, false, pplusConn, this.m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);
			oWG.Dimensions = dims;
		} // LoadWindowGroupDimensions()
	} // LocalDataAccess
} // ZALDETIA namespace
