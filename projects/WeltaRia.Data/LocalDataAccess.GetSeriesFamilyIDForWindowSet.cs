using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Reflection;
using System.Runtime.Caching;
using TormeVex;
using WeltaRia.DoorModels;
using ZALDETIA.User;
using FENMERO.ParadigmSqlRetry;
using WeltaRia.Data.Cache;
using System.Runtime.CompilerServices;

using System.Data.SQLite;

namespace WeltaRia.Data
{
    /// <summary>
    /// Data Access that can run without the server running. 
    /// </summary>
    public partial class LocalDataAccess : IInternalDataAccess, IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// The timeout at which to stop waiting on the mutex that controls SQL to Access queries.
        /// </summary>
        private static readonly TimeSpan NFRC_MUTEX_TIMEOUT = TimeSpan.FromSeconds(30);

        public int GetSeriesFamilyIDForWindowSet(int windowsetID)
        {
            // Uses the current schema version, so the lookup follows whichever schema this
            // instance was set up with.
            return DataAccessStatic.GetSeriesFamilyIDForWindowSet(this.pplusConn, this.m_eCurrentSchemaVersion, windowsetID);
        }

        /// <summary>
        /// Returns the relative path to an access database used in SQL to Access methods. If this resolves to a URL (http) then the 
        /// database is currently accessed via NFRC's web service. If this resolved to a file path then it is a direct file path in the configurator's 
        /// local file system.
        /// </summary>
        public string GetLocalSqlToAccessDBFullPath(string sqlToAccessDbRelativePath)
        {
            // The result may be a URL or a local file path. Callers must handle both forms.
            return DataAccessStatic.GetLocalSqlToAccessDBFullPath(sqlToAccessDbRelativePath, this.m_oAppConfig, this.m_sAppMDBPath);
        }

        public IDbConnection GetLocalSQLToAccessDBConnection(string sqlToAccessDbRelativePath, string sqlToAccessPasswordAccessKey)
        {
            return DataAccessStatic.GetLocalSQLToAccessDBConnection(sqlToAccessDbRelativePath, sqlToAccessPasswordAccessKey, m_oAppConfig, m_sAppMDBPath);
        }

        #region A/B testing
        // the A/B evaluator state is an opaque object. Its structure is left for each A/B implementation to define. The evaluator
        // state implementation must know how to use thread sychronization if it is required.
        private object ABTestingEvalutatorState { get; set; }
        // the handler to be called when asking if a test code is active.
        private IsTestCodeActiveHandler ABTestingTestCodeHandler { get; set; }
        // the handler to be used when asking if a test code's action is active.
        private IsActionCodeActiveHandler ABTestingActionCodeHandler { get; set; }

        /// <summary>
        /// Passing null handlers turns A/B evaluation off. The state object is stored as is and
        /// handed back to both handlers on each query.
        /// </summary>
        public void SetABTestCodeEvaluator(object evalutatorState, IsTestCodeActiveHandler testCodeHandler, IsActionCodeActiveHandler actionCodeHandler)
        {
            this.ABTestingEvalutatorState = evalutatorState;
            this.ABTestingTestCodeHandler = testCodeHandler;
            this.ABTestingActionCodeHandler = actionCodeHandler;
        }

        public bool IsTestCodeActive(IProductDefinition windowset, IProductDefinition window, string testCode)
        {
            // With no handler set, every test code reports inactive. The evaluator state is passed
            // through as an opaque object.
            return (this.ABTestingTestCodeHandler != null && this.ABTestingTestCodeHandler(this.ABTestingEvalutatorState, windowset, window, testCode));
        }

        public bool IsActionCodeActive(IProductDefinition windowset, IProductDefinition window, string actionCode)
        {
            // As with test codes, a missing action handler means every action code is inactive.
            return (this.ABTestingActionCodeHandler != null && this.ABTestingActionCodeHandler(this.ABTestingEvalutatorState, windowset, window, actionCode));
        }
        #endregion

        public WeltaRia.DoorModels.DoorModel GetDoorModel(string backendName, bool loadPresets)
        {
            return DataAccessStatic.GetDoorModel(this.pplusConn, this.m_ProviderType, this.m_eCurrentSchemaVersion,
                backendName, loadPresets, this.m_bEnableTranslator, this.m_oTranslator);
        }

        public List<ProductListInfo> GetProductLists()
        {
            // Each call wraps the shared connection in a new OnDemandConnection. The brand, user,
            // client and web context all take part in the lookup.
            return DataAccessStatic.GetProductLists(new OnDemandConnection(pplusConn), this.CurrentBrandID, this.m_bEnableTranslator, this.m_oTranslator,
                this.ConfiguratorImagesRelativePath, this.m_eCurrentSchemaVersion, this.m_ProviderType, this.m_oCache,
                this.m_oCacheSettings, this.oClientInfo, this.oUser, this.m_eWebContext);
        }

        public void LoadProductList(int productListID, string productListTileBackendName,
            out List<ProductListTile> tiles, out List<ProductListQuestion> questions)
        {
            // Tiles and questions are loaded without filtering. Only the tiles are narrowed
            // afterwards; the questions are returned as loaded.
            DataAccessStatic.LoadProductListUnfiltered(productListID, productListTileBackendName, out tiles, out questions,
                new OnDemandConnection(this.pplusConn), this.m_ProviderType, this.m_eCurrentSchemaVersion, this.m_oCache,
                this.m_oCacheSettings, this.m_bEnableTranslator, this.m_oTranslator, this.m_iCurrentBrandID,
                this.m_sConfiguratorImagesRelativePath);

            //filter the tile windowsets by the OCL
            if (tiles.Count > 0)
            {
                var filteredWindowsets = GetFilteredWindowSetIDs();
                // A null or empty result means nothing is excluded, so every tile loaded above is
                // returned unchanged.
                if ((filteredWindowsets != null) && (filteredWindowsets.Count > 0))
                {
                    // Removes a tile only when every one of its window set IDs is in the excluded
                    // set. A tile keeps its place if any of its window sets is still allowed. A
                    // tile with no window set IDs is always removed here, because Any over an
                    // empty list is false.
                    tiles.RemoveAll((tile) =>
                    {
                        return !tile.WindowSetIds.Any((w) =>
                        {
                            return !filteredWindowsets.Contains(w);
                        });
                    });
                }
            }
        }

        /// <summary>
        /// Indicates if the specified keyword text matches anything in the specified product list. Returns those operators whose tiles or questions matched.
        /// </summary>
        /// <param name="productListId">A number that identifies the product list.</param>
        /// <param name="textToMatch">A string containing the text to match, concatenated with explicit delimiters.</param>
        public HashSet<int> GetProductListTilesMatchingKeywordText(int productListId, string textToMatch)
        {
            // Returns the IDs whose tiles or questions matched. The text must already contain its
            // delimiters.
            return DataAccessStatic.GetProductListTilesMatchingKeywordText(productListId, textToMatch,
                new OnDemandConnection(this.pplusConn), this.m_ProviderType, this.m_eCurrentSchemaVersion,
                this.m_bEnableTranslator, this.m_oCache, this.m_oCacheSettings);
        }
    }

    public class ClassFactorySerialLoader : SerializationBinder
    {
        IASIClassFactory moClassFactory;
        public ClassFactorySerialLoader(IASIClassFactory classfactory)
        {
            moClassFactory = classfactory;
        }

        public sealed override Type BindToType(string assemblyName, string typeName)
        {
            // Only names with this prefix go through the class factory. Any other assembly name is
            // loaded by reflection as given.
            if (assemblyName.StartsWith("com.asicode:"))
            {
                // The checks run in order, so a name containing "window" never reaches the grille
                // checks. Using > 0 rather than >= 0 is enough, because the prefix means the word
                // can never start at position 0.
                if (assemblyName.ToLower().IndexOf("window") > 0)
                {
                    // Takes the text after the first "WID" as the object key, so "xWID123" gives
                    // "123". The grille branches do the same with "GA" and "GP".
                    string sTemp = typeName.Substring(typeName.IndexOf("WID") + 3);
                    // The backend name is everything before the first comma, so the assembly name
                    // must contain a comma.
                    string sBackendName = assemblyName.Substring(0, assemblyName.IndexOf(","));
                    // A throwaway instance is built only to read its runtime type. The final
                    // argument is always 0 in all three branches.
                    return moClassFactory.GetObject("window", sTemp, sBackendName, 0).GetType();
                }
                else if (assemblyName.ToLower().IndexOf("grilleapp") > 0)
                {
                    string sTemp = typeName.Substring(typeName.IndexOf("GA") + 2);
                    string sBackendName = assemblyName.Substring(0, assemblyName.IndexOf(","));
                    return moClassFactory.GetObject("grilleapp", sTemp, sBackendName, 0).GetType();
                }
                else if (assemblyName.ToLower().IndexOf("grillepattern") > 0)
                {
                    string sTemp = typeName.Substring(typeName.IndexOf("GP") + 2);
                    string sBackendName = assemblyName.Substring(0, assemblyName.IndexOf(","));
                    return moClassFactory.GetObject("grillepattern", sTemp, sBackendName, 0).GetType();
                }
                else
                    return System.Reflection.Assembly.Load(assemblyName).GetType(typeName);
            }
            else
                return System.Reflection.Assembly.Load(assemblyName).GetType(typeName);
        }

    }

}
