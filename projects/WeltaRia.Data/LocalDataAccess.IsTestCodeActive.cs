/*
 * Answers A/B testing questions by handing each test or action code to a handler delegate together
 * with a shared evaluator state, and answers false when no handler is set. Door models, product
 * lists and keyword matches are loaded by forwarding this instance's connection, schema version,
 * provider type, cache and translator settings to DataAccessStatic. LoadProductList then drops
 * tiles whose windowsets are all in the filtered windowset set.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Data; // Required for IDbConnection interface.
using System.Xml; // for XmlDocument
using System.Security;
using WeltaRia;  // for ComponentCategory
using WeltaRia.Data.Cache;
using TormeVex;

namespace WeltaRia.Data
{
    public partial class LocalDataAccess : IAppDataAccess, ICloneable
    {
        // ** AB Testing and Optional Content **
        public bool IsTestCodeActive(IProductDefinition windowset, IProductDefinition window, string testCode)
        {
            // The handler is read into a local once, so the null check and the call use the same
            // delegate.
            var handler = this.ABTestingTestCodeHandler;
            if (handler != null) return handler(this.ABTestingEvalutatorState, windowset, window, testCode);
            else return false;
        }

        /// <summary>
        /// Same shape as IsTestCodeActive, but uses the action code handler.
        /// </summary>
        public bool IsActionCodeActive(IProductDefinition windowset, IProductDefinition window, string actionCode)
        {
            var handler = this.ABTestingActionCodeHandler;
            if (handler != null) return handler(this.ABTestingEvalutatorState, windowset, window, actionCode);
            else return false;
        }

        public DoorModels.DoorModel GetDoorModel(string backendName, bool loadPresets)
        {
            // Unlike the product list methods, this passes pplusConn directly instead of wrapping
            // it in an OnDemandConnection.
            return DataAccessStatic.GetDoorModel(this.pplusConn, this.m_ProviderType, this.m_eCurrentSchemaVersion, backendName, loadPresets, this.m_bEnableTranslator, this.m_oTranslator);
        }

        public List<ProductListInfo> GetProductLists()
        {
            return DataAccessStatic.GetProductLists(new OnDemandConnection(pplusConn), CurrentBrandID, m_bEnableTranslator, m_oTranslator,
              this.ConfiguratorImagesRelativePath, this.m_eCurrentSchemaVersion, this.m_ProviderType, this.m_oCache, this.m_oCacheSettings,
              oClientInfo, oUser, m_eWebContext);
        }


        public void LoadProductList(int productListID, string productListTileBackendName, out List<ProductListTile> tiles, out List<ProductListQuestion> questions)
        {
            // Tiles are loaded unfiltered here; the windowset filter below is applied afterward to
            // the out list.
            DataAccessStatic.LoadProductListUnfiltered(productListID, productListTileBackendName, out tiles, out questions,
                                                       new OnDemandConnection(pplusConn),
                                                       this.m_ProviderType, this.m_eCurrentSchemaVersion, this.m_oCache, this.m_oCacheSettings, this.m_bEnableTranslator, this.m_oTranslator, this.m_iCurrentBrandID, this.m_sConfiguratorImagesRelativePath);

            // For WS15: CORE-20323, CORE-22902 
            // Apply the windowset filter to the loaded tiles.
            if (tiles.Count > 0)
            {
                HashSet<int> filteredWindowsets = GetFilteredWindowSetIDs();
                // A null or empty set means no windowset filter applies, so every loaded tile is
                // kept.
                if (filteredWindowsets != null && filteredWindowsets.Count > 0)
                {
                    // CORE-20493: In cases of multi-elevation windowsets, there's one tile that has all the ws ids.
                    // Removing any windowset from the tile would remove all tiles with that windowset from the list.
                    tiles.RemoveAll(t => !t.WindowSetIds.Any(w => !filteredWindowsets.Contains(w)));
                }
            }
        }

        public HashSet<int> GetProductListTilesMatchingKeywordText(int productListId, string textToMatch)
        {
            // Matching is delegated entirely to DataAccessStatic with a fresh OnDemandConnection.
            return DataAccessStatic.GetProductListTilesMatchingKeywordText(productListId, textToMatch, new OnDemandConnection(pplusConn), this.m_ProviderType, this.m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oCache, this.m_oCacheSettings);
        }

        #region Non-Interface Methods

        /// <summary>
        /// As a static readonly field, this value is shared by all LocalDataAccess instances.
        /// </summary>
        private static readonly TimeSpan NFRC_MUTEX_TIMEOUT = TimeSpan.FromSeconds(30);

        #endregion // End Non-Interface Methods
    }
}
