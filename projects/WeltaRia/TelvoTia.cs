/*
 * Finds, loads and instantiates classes from versioned, per-brand assembly files on disk, and can
 * take those assemblies from a prebuilt in-memory cache instead. Initialize must run first to
 * supply the paths, version list, compiled type, brands and cache. Each GetObject overload sets
 * the current brand, sends the type string to a wrapper that checks the compiled type, and then to
 * a *VBNET retriever. The retriever takes the assembly from the brand's cache entry, or loads it
 * through LoadVBNETAssembly, and creates the named class. GeneratePKCache builds a separate cache
 * in three stages: MRU lists, then eviction and preload setup, then assembly loading per brand.
 * The brand prefix, brand folder and current brand ID are instance state read by both path
 * building and cache lookup, so calls on one instance depend on call order.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.ApplicationConfiguration;

namespace WeltaRia
{
    /// <summary>
    /// Every GetObject call rewrites the brand fields before it resolves anything, so two calls
    /// running at once on one instance would share and overwrite that state; Clone gives a separate
    /// instance with the same settings but no cache.
    /// </summary>
    public class TelvoTia : IASIClassFactory, ICloneable
    {
        #region " Private data members "
        /// <summary>
        /// Read only when deriving NGENCompliantPKLoading and when copying settings in Clone.
        /// </summary>
        bool mbDebug;
        /// <summary>
        /// Root folder for versioned paths when NGEN-compliant loading is off; a
        /// "\PK&lt;version&gt;" segment is appended directly to it.
        /// </summary>
        string m_sConfiguratorPath;
        /// <summary>
        /// Root for unversioned loading; brand folders and directory constants both begin with a
        /// backslash, so this value is joined to them with no separator of its own.
        /// </summary>
        string sBasePath;
        
        /// <summary>
        /// Version list used for path resolution and cache building; when it is null or empty, or
        /// m_iPKVersion is negative, LoadVBNETAssembly builds plain paths under sBasePath instead.
        /// </summary>
        private PKDLLInfoByVersionList m_alPKInfo;
        /// <summary>
        /// Only CompiledPKDLLTypes.VBNET is served; every Get*Class wrapper throws
        /// NotSupportedException for any other value.
        /// </summary>
        private CompiledPKDLLTypes m_eCompiledPKDLLTypes;
        /// <summary>
        /// A negative value switches LoadVBNETAssembly to unversioned paths and lets it fall back
        /// to a wildcard search when the exact file is missing.
        /// </summary>
        private int m_iPKVersion;
        private bool Remote { get; set; }
        private bool UseCTest { get; set; }
        /// <summary>
        /// Holds the already-combined result computed in Initialize, not the raw caller flag.
        /// </summary>
        private bool NGENCompliantPKLoading { get; set; }
        /// <summary>
        /// Prefix for the relative probing path registered in NGEN-compliant mode, unless
        /// RemoveConfiguratorDirectoryFromPrivateBinPaths drops it.
        /// </summary>
        private string PrivatePath { get; set; }
        private bool RemoveConfiguratorDirectoryFromPrivateBinPaths { get; set; }
        /// <summary>
        /// Cache installed through Initialize and read by GetPKDataCache; GeneratePKCache returns
        /// its new cache without assigning it here.
        /// </summary>
        private PKDataCache m_oPKDataCache;
        /// <summary>
        /// Looked up by SetBrandInformation; when null, every brand ID resolves to empty prefix and
        /// folder.
        /// </summary>
        private BrandList m_lBrands;
        /// <summary>
        /// Either empty or the brand's BackendName followed by a dot, e.g. "Ab." for BackendName
        /// "Ab"; it prefixes both file names and version lookup keys.
        /// </summary>
        private string m_sBrandDllPrefix;
        /// <summary>
        /// Either empty or a backslash followed by BackendName, e.g. "\Ab", inserted between the
        /// root and a type directory.
        /// </summary>
        private string m_sBrandFolder;
        /// <summary>
        /// Brand whose entry GetPKDataCache reads from the cache's BrandCache; 0 stands for the
        /// unbranded case.
        /// </summary>
        private int m_iCurrentBrandID;
        /// <summary>
        /// Bit flags tested by the two logging methods; each flag is checked on its own, so both
        /// kinds of trace can be on together.
        /// </summary>
        private PKCacheLogLevels m_eTraceLog;

        #region " Re-used constants "
        /// <summary>
        /// Every directory constant starts and ends with a backslash, so it joins a brand folder on
        /// the left and a file name on the right; m_sLibraryDirectory serves both Library and
        /// PKLibrary files.
        /// </summary>
        private const string m_sWrappingDirectory = @"\wrap\";
        private const string m_sWindowDirectory = @"\w\";
        private const string m_sWindowsetDirectory = @"\ws\";
        private const string m_sGrillePatternDirectory = @"\gp\";
        private const string m_sGrilleAppDirectory = @"\ga\";
        private const string m_sCommonDirectory = @"\common\";
        private const string m_sParametricDirectory = @"\p\";
        private const string m_GrilleEngineDirectory = @"\ge\";
        private const string m_sLibraryDirectory = @"\library\";
        private const string m_WindowgroupDirectory = @"\windowgroup\";
        #endregion
        #endregion

        #region " Constructor / Destructor "
        /// <summary>
        /// Starts with no brand (empty prefix and folder, ID 0); nothing else is set until
        /// Initialize runs.
        /// </summary>
        public TelvoTia()
        {
            m_sBrandDllPrefix = string.Empty;
            m_sBrandFolder = string.Empty;
            m_iCurrentBrandID = 0;
        }
        #endregion

        #region " Public methods "
        /// <summary>
        /// Stores the settings for later calls; several object parameters are cast to concrete
        /// types, so a value of the wrong type throws InvalidCastException, while null casts to
        /// null.
        /// </summary>
        public void Initialize(bool Debug, string sDataBaseLocation, string sWorkingPath, string CompanyNameSpace, 
                               string ConfiguratorPath, object ExtraInformation, int CompiledDLLType, object CacheObject, 
                               object AvailableBrands, int PKVersion, bool Remote, bool UseCTest, string PrivatePath, 
                               bool NGENCompliantPKLoading, bool RemoveConfiguratorDirectoryFromPrivateBinPaths, PKCacheLogLevels traceLevels, bool IsBackupMode)
        {
            this.Remote = Remote;
            this.UseCTest = UseCTest;

            mbDebug = Debug;
            m_iPKVersion = PKVersion;
            m_sConfiguratorPath = ConfiguratorPath;
            // A null ExtraInformation leaves the version list null, which routes all loading
            // through the unversioned sBasePath branch.
            m_alPKInfo = (PKDLLInfoByVersionList)ExtraInformation;
            m_eCompiledPKDLLTypes = (CompiledPKDLLTypes)CompiledDLLType;
            m_oPKDataCache = (PKDataCache)CacheObject;
            // NGEN-compliant loading is kept only for a versioned, non-debug, non-remote,
            // non-CTest setup with a non-empty version list; if any condition fails, assemblies
            // are loaded from full file paths instead.
            this.NGENCompliantPKLoading = NGENCompliantPKLoading && !Debug && !Remote && !UseCTest && PKVersion >= 0 && m_alPKInfo != null && m_alPKInfo.Count > 0;
            this.PrivatePath = PrivatePath;
            this.RemoveConfiguratorDirectoryFromPrivateBinPaths = RemoveConfiguratorDirectoryFromPrivateBinPaths;
            m_eTraceLog = traceLevels;

            // A null brand list leaves m_lBrands as it was, which on a new instance means null.
            if (AvailableBrands != null)
            {
                m_lBrands = (BrandList)AvailableBrands;
            }

            sBasePath = sWorkingPath;
        }

        public void Dispose()
        {

        }
        #endregion

        #region " Private methods "
        /// <summary>
        /// Shared message for the NotSupportedException that each Get*Class wrapper throws when the
        /// compiled type is not VBNET.
        /// </summary>
        private string GetVsaExceptionMessage()
        {
            return "This PK version was scripted using Visual Studio for Applications, which is no longer supported. Update to the latest PK version.";
        }
        #region " PK Cache Functions "
        /// <summary>
        /// Builds a new cache for every brand in brandsToCache, or for brand 0 when no brands are
        /// given, and returns it without installing it on this instance. The current brand folder,
        /// prefix and ID are saved and restored, because GeneratePKCacheForBrand overwrites
        /// m_sBrandFolder and m_sBrandDllPrefix for each brand.
        /// </summary>
        public object GeneratePKCache(List<PKDLLTypes> lstPKCacheExclusion, BrandList brandsToCache, clsApplicationConfiguration appConfig, object MRUInformation, bool allowLimitedCache)
        {
            // The brand passes below overwrite the brand folder and prefix, so the values in
            // effect for GetObject calls are saved here and put back before returning.
            string sBrandFolderTempHolder = m_sBrandFolder;
            string sBrandDllPrefixTempHolder = m_sBrandDllPrefix;
            int iBrandIDTempHolder = m_iCurrentBrandID;
            // Built fresh with this instance's trace level; m_oPKDataCache is not touched, so it
            // is up to the caller to install the result.
            PKDataCache oPKDataCache = new PKDataCache(m_eTraceLog);

            // Limits are copied only when both conditions hold; otherwise the limits are whatever
            // PKDataCache sets by default.
            if (allowLimitedCache && appConfig != null)
            {
                oPKDataCache.WindowLimit = appConfig.PKCacheWindowLimit;
                oPKDataCache.GrilleAppLimit = appConfig.PKCacheGrilleAppLimit;
                oPKDataCache.GrillePatternLimit = appConfig.PKCacheGrillePatternLimit;
                oPKDataCache.PKLibraryLimit = appConfig.PKCachePKLibraryLimit;
            }

            // First pass, one entry per brand ID in BrandCache: it only collects MRU records into
            // the shared AllCached* lists and stores an empty PKCachedData per brand.
            if (brandsToCache != null && brandsToCache.Count > 0)
            {
                foreach (Brand brd in brandsToCache)
                {
                    if (MRUInformation == null)
                    {
                        oPKDataCache.BrandCache.Add(brd.BrandID, PreGeneratePKCacheForBrand(lstPKCacheExclusion, brd, null, oPKDataCache));
                    }
                    else
                    {
                        oPKDataCache.BrandCache.Add(brd.BrandID, PreGeneratePKCacheForBrand(lstPKCacheExclusion, brd, (PKCacheMRUInformation)MRUInformation, oPKDataCache));                        
                    }                    
                }
            }
            else
            {
                if (MRUInformation == null)
                {
                    // With no brands given, everything is stored under brand ID 0, the same ID
                    // GetPKDataCache uses when no brand is selected.
                    oPKDataCache.BrandCache.Add(0, PreGeneratePKCacheForBrand(lstPKCacheExclusion, null, null, oPKDataCache));
                }
                else
                {
                    oPKDataCache.BrandCache.Add(0, PreGeneratePKCacheForBrand(lstPKCacheExclusion, null, (PKCacheMRUInformation)MRUInformation, oPKDataCache));
                }
            }

            // Runs once, after the MRU lists of all brands are collected and before any assembly
            // is loaded, so eviction and preload creation see the records of every brand together.
            SetupMRUInformation(oPKDataCache);

            // Second pass, over the same brands and IDs as the first, so each BrandCache lookup
            // below finds the entry added there.
            if (brandsToCache != null && brandsToCache.Count > 0)
            {
                foreach (Brand brd in brandsToCache)
                {
                    GeneratePKCacheForBrand(lstPKCacheExclusion, brd, oPKDataCache.BrandCache[brd.BrandID], oPKDataCache);
                }
            }
            else
            {
                GeneratePKCacheForBrand(lstPKCacheExclusion, null, oPKDataCache.BrandCache[0], oPKDataCache);
            }

            // Restoring the ID as well as the folder and prefix leaves later GetObject calls as
            // they were before cache generation.
            m_sBrandFolder = sBrandFolderTempHolder;
            m_sBrandDllPrefix = sBrandDllPrefixTempHolder;
            m_iCurrentBrandID = iBrandIDTempHolder;

            return (object)oPKDataCache;
        }        

        /// <summary>
        /// Eviction runs before the preload entries are created, so the preload works only on
        /// records that survived each type's limit; the four types are handled independently.
        /// </summary>
        private void SetupMRUInformation(PKDataCache pkCache)
        {
            pkCache.EvictLeastRecentlyUsedWindows();
            pkCache.EvictLeastRecentlyUsedGrilleApps();
            pkCache.EvictLeastRecentlyUsedGrillePatterns();
            pkCache.EvictLeastRecentlyUsedPKLibraries();

            pkCache.CreateWindowsForPreLoad();
            pkCache.CreateGrilleAppsForPreLoad();
            pkCache.CreateGrillePatternsForPreLoad();
            pkCache.CreatePKLibrariesForPreLoad();
        }

        /// <summary>
        /// Returns an empty PKCachedData in every case; its only effect is adding MRU-based cache
        /// info for this brand to pkdataCache's shared lists. With no version list or no MRU data,
        /// nothing is added.
        /// </summary>
        private PKCachedData PreGeneratePKCacheForBrand(List<PKDLLTypes> lstPKCacheExclusion, Brand oCurrentBrand, 
            PKCacheMRUInformation MRUInformation, PKDataCache pkdataCache)
        {            
            PKCachedData oPKCache = new PKCachedData();

            if (m_alPKInfo != null && m_alPKInfo.Count > 0)
            {
                if (MRUInformation != null)
                {
                    // A null brand maps to 0, matching the key GeneratePKCache uses for the
                    // unbranded cache.
                    int iBrandID = 0;

                    if (oCurrentBrand != null)
                    {
                        iBrandID = oCurrentBrand.BrandID;
                    }

                    // Lookups below go through the brand-specific subset, so an MRU record is kept
                    // only if this brand has version information for that type and ID.
                    PKDLLInfoByVersionList lstBrandSpecificPKInfo = m_alPKInfo.GetBrandSpecificPKDLLInfo(iBrandID);


                    // An MRU record with no matching version entry is dropped quietly; only
                    // matches are added and, when MRU tracing is on, logged. The three loops that
                    // follow use the same rule for their own types.
                    foreach (CachedObjectMRU lstWindows in MRUInformation.WindowMRUInfo.GetListByBrand(iBrandID))
                    {
                        PKDLLInfoByVersion pkInfo = lstBrandSpecificPKInfo.GetPKInfoByTypeAndID(PKDLLTypes.Window, lstWindows.ID, iBrandID);

                        if (pkInfo != null)
                        {
                            pkdataCache.AllCachedWindows.Add(new WindowCacheInfo(lstWindows));
                            LogPKCacheMRULoading(pkInfo.PKDLLType, pkInfo.ID, pkInfo.BrandID);
                        }
                    }

                    foreach (CachedObjectMRU lstGrilleApps in MRUInformation.GrilleAppMRUInfo.GetListByBrand(iBrandID))
                    {
                        PKDLLInfoByVersion pkInfo = lstBrandSpecificPKInfo.GetPKInfoByTypeAndID(PKDLLTypes.GrilleApp, lstGrilleApps.ID, iBrandID);

                        if (pkInfo != null)
                        {
                            pkdataCache.AllCachedGrilleApps.Add(new GrilleAppCacheInfo(lstGrilleApps));
                            LogPKCacheMRULoading(pkInfo.PKDLLType, pkInfo.ID, pkInfo.BrandID);
                        }
                    }

                    foreach (CachedObjectMRU lstGP in MRUInformation.GrillePatternMRUInfo.GetListByBrand(iBrandID))
                    {
                        PKDLLInfoByVersion pkInfo = lstBrandSpecificPKInfo.GetPKInfoByTypeAndID(PKDLLTypes.GrillePattern, lstGP.ID, iBrandID);

                        if (pkInfo != null)
                        {
                            pkdataCache.AllCachedGrillePatterns.Add(new GrillePatternCacheInfo(lstGP));
                            LogPKCacheMRULoading(pkInfo.PKDLLType, pkInfo.ID, pkInfo.BrandID);
                        }
                    }

                    foreach (CachedObjectMRU lstPKLibrary in MRUInformation.PKLibraryMRUInfo.GetListByBrand(iBrandID))
                    {
                        PKDLLInfoByVersion pkInfo = lstBrandSpecificPKInfo.GetPKInfoByTypeAndID(PKDLLTypes.PKLibrary, lstPKLibrary.ID, iBrandID);

                        if (pkInfo != null)
                        {
                            pkdataCache.AllCachedPKLibraries.Add(new PKLibraryCacheInfo(lstPKLibrary));
                            LogPKCacheMRULoading(pkInfo.PKDLLType, pkInfo.ID, pkInfo.BrandID);
                        }
                    }
                }
            }

            return oPKCache;
        }

        /// <summary>
        /// Loads the assemblies of one brand into pkCache, skipping excluded DLL types and entries
        /// belonging to other brands. It sets m_sBrandFolder and m_sBrandDllPrefix as a side effect,
        /// which LoadVBNETAssembly reads to build paths and lookup keys.
        /// </summary>
        private void GeneratePKCacheForBrand(List<PKDLLTypes> lstPKCacheExclusion, Brand oCurrentBrand, PKCachedData pkCache, PKDataCache dataCache)
        {
            // Cleared first so a null brand, or one with an empty BackendName, never inherits the
            // previous brand's folder or prefix.
            m_sBrandFolder = string.Empty;
            m_sBrandDllPrefix = string.Empty;
            int iBrandID = 0;
            
            if (oCurrentBrand != null)
            {
                // For BackendName "Ab" this gives prefix "Ab." and folder "\Ab"; these are the
                // fields LoadVBNETAssembly reads for paths and keys.
                m_sBrandDllPrefix = string.IsNullOrEmpty(oCurrentBrand.BackendName) ? string.Empty : oCurrentBrand.BackendName + ".";
                m_sBrandFolder = string.IsNullOrEmpty(oCurrentBrand.BackendName) ? string.Empty : "\\" + oCurrentBrand.BackendName;
                iBrandID = oCurrentBrand.BrandID;
            }

            if (m_alPKInfo != null && m_alPKInfo.Count > 0)
            {
                foreach (PKDLLInfoByVersion pkInfo in m_alPKInfo)
                {
                    // An entry is loaded only if its type is not excluded and it belongs to
                    // exactly this brand, so entries for brand 0 are not shared with named brands.
                    if (lstPKCacheExclusion.Contains(pkInfo.PKDLLType) == false & iBrandID == pkInfo.BrandID)
                    {
                        string WithinPKPath = null;
                        Dictionary<string, Assembly> oAssemblyCache = null;
                        // The unprefixed BaseDLLName is both the load argument and the key in the
                        // assembly dictionaries; LoadVBNETAssembly adds the brand prefix itself.
                        string resolvedBaseDLLName = pkInfo.BaseDLLName;
                        // Set to true only for WindowGroup, so only a missing WindowGroup file is
                        // tolerated during cache building; any other load failure ends the whole
                        // GeneratePKCache call.
                        bool returnNullOnError = false;

                        PKDLLTypes dllType = pkInfo.PKDLLType;
                        CachedObjectMRUAssembly datCache = null;

                        switch (dllType)
                        {
                            case PKDLLTypes.GrilleApp:
                                // Types with a limit follow one rule: with a limit of 0 every
                                // entry is loaded, and otherwise only IDs already in the brand's
                                // dictionary are loaded. For example, with GrilleAppLimit 5, an ID
                                // that has no entry is skipped because WithinPKPath stays null.
                                // The Window and GrillePattern cases follow the same rule.
                                if (dataCache.GrilleAppLimit == 0 || pkCache.GrilleAppCacheClass.ContainsKey(pkInfo.ID))
                                {
                                    WithinPKPath = m_sGrilleAppDirectory;

                                    // An existing entry is kept and only receives the loaded
                                    // assembly, so its recorded MRU details stay as they are.
                                    if (pkCache.GrilleAppCacheClass.ContainsKey(pkInfo.ID))
                                    {
                                        datCache = pkCache.GrilleAppCacheClass[pkInfo.ID];
                                    }
                                }

                                break;
                            case PKDLLTypes.GrillePattern:
                                if (dataCache.GrillePatternLimit == 0 || pkCache.GrillePatternCacheClass.ContainsKey(pkInfo.ID))
                                {
                                    WithinPKPath = m_sGrillePatternDirectory;

                                    if (pkCache.GrillePatternCacheClass.ContainsKey(pkInfo.ID))
                                    {
                                        datCache = pkCache.GrillePatternCacheClass[pkInfo.ID];
                                    }
                                }

                                break;
                            // Parametric, WindowSet and Wrap entries go into name-keyed assembly
                            // dictionaries rather than ID-keyed info objects, and are always
                            // loaded whatever the limits.
                            case PKDLLTypes.Parametric:
                                oAssemblyCache = pkCache.ParametricCacheAssembly;
                                WithinPKPath = m_sParametricDirectory;
                                break;
                            case PKDLLTypes.Window:
                                if (dataCache.WindowLimit == 0 || pkCache.WindowCacheClass.ContainsKey(pkInfo.ID))
                                {
                                    WithinPKPath = m_sWindowDirectory;

                                    if (pkCache.WindowCacheClass.ContainsKey(pkInfo.ID))
                                    {
                                        datCache = pkCache.WindowCacheClass[pkInfo.ID];
                                    }
                                }
                                
                                break;
                            case PKDLLTypes.WindowSet:
                                oAssemblyCache = pkCache.WindowsetCacheAssembly;
                                WithinPKPath = m_sWindowsetDirectory;
                                break;
                            case PKDLLTypes.Wrap:
                                oAssemblyCache = pkCache.WrappingCacheAssembly;
                                WithinPKPath = m_sWrappingDirectory;
                                break;
                            // PKLibrary has a limit but no single entry per ID, because one
                            // assembly yields several class entries, so datCache is left null here
                            // and entries are handled during the type scan below.
                            case PKDLLTypes.PKLibrary:
                                if (dataCache.PKLibraryLimit == 0 || pkCache.PKLibraryCacheClass.ContainsKey(pkInfo.ID))
                                {
                                    WithinPKPath = m_sLibraryDirectory;
                                }
                                break;
                            case PKDLLTypes.Common:
                                WithinPKPath = m_sCommonDirectory;
                                break;
                            case PKDLLTypes.GrilleEngine:
                                WithinPKPath = m_GrilleEngineDirectory;
                                break;
                            case PKDLLTypes.Library:
                                WithinPKPath = m_sLibraryDirectory;
                                break;
                            case PKDLLTypes.WindowGroup:
                                WithinPKPath = m_WindowgroupDirectory;
                                returnNullOnError = true;
                                break;
                        }

                        #region " Trap uninitialized sWithinPath "
                        // A null WithinPKPath means either the type matched no case or a limited
                        // type was filtered out; such an entry is skipped.
                        if (WithinPKPath != null)
                        {
                            Assembly oAssembly = LoadVBNETAssembly(resolvedBaseDLLName, dllType, WithinPKPath, returnNullOnError);
                            LogPKCacheAssemblyLoading(pkInfo.PKDLLType,pkInfo.ID,oAssembly);

                            if (oAssemblyCache != null)
                            {
                                // Dictionary.Add throws ArgumentException on a duplicate key, so
                                // two version entries with the same BaseDLLName, type and brand
                                // would stop cache generation.
                                oAssemblyCache.Add(resolvedBaseDLLName, oAssembly);
                            }
                            else
                            {
                                switch (dllType)
                                {
                                    case PKDLLTypes.GrilleApp:
                                        if (datCache != null)
                                        {
                                            datCache.Assembly = oAssembly;
                                        }
                                        else
                                        {
                                            // A new entry is stamped with the cache's current MRU
                                            // number for its type.
                                            pkCache.GrilleAppCacheClass.Add(pkInfo.ID, new GrilleAppCacheInfo(null, oAssembly,
                                                dataCache.CurrentGrilleAppMRUNumber, pkInfo.ID, pkInfo.BrandID));
                                        }
                                        break;
                                    case PKDLLTypes.GrillePattern:
                                        if (datCache != null)
                                        {
                                            datCache.Assembly = oAssembly;
                                        }
                                        else
                                        {
                                            pkCache.GrillePatternCacheClass.Add(pkInfo.ID, new GrillePatternCacheInfo(null, oAssembly,
                                                dataCache.CurrentGrillePatternMRUNumber, pkInfo.ID,pkInfo.BrandID));
                                        }
                                        break;
                                    case PKDLLTypes.Window:
                                        if (datCache != null)
                                        {
                                            datCache.Assembly = oAssembly;
                                        }
                                        else
                                        {
                                            pkCache.WindowCacheClass.Add(pkInfo.ID, new WindowCacheInfo(null, oAssembly,
                                                dataCache.CurrentWindowMRUNumber, pkInfo.ID, pkInfo.BrandID));
                                        }
                                        break;
                                    case PKDLLTypes.PKLibrary:

                                        // The per-ID list is created once, with the assembly;
                                        // later class entries are added to it.
                                        if (pkCache.PKLibraryCacheClass.ContainsKey(pkInfo.ID) == false)
                                        {
                                            pkCache.PKLibraryCacheClass.Add(pkInfo.ID, new PKLibraryCacheInfoList(oAssembly));
                                        }
                                   
                                        // GetTypes can throw ReflectionTypeLoadException if any
                                        // type fails to load, and that exception is not caught
                                        // here.
                                        foreach (Type type in oAssembly.GetTypes())
                                        {
                                            // Only classes whose direct base type is AVSAPKLibrary
                                            // are taken; a class deriving from it through another
                                            // class is not, so type.Name keys only those direct
                                            // subclasses.
                                            if (type.IsClass && (type.BaseType == typeof(AVSAPKLibrary)))
                                            {
                                                if (pkCache.PKLibraryCacheClass[pkInfo.ID].ContainsKey(type.Name))
                                                {
                                                    pkCache.PKLibraryCacheClass[pkInfo.ID][type.Name].Assembly = oAssembly;
                                                }
                                                else
                                                {
                                                    pkCache.PKLibraryCacheClass[pkInfo.ID].Add(type.Name, new PKLibraryCacheInfo(null, oAssembly,
                                                        dataCache.CurrentPKLibraryMRUNumber, pkInfo.ID, type.Name, pkInfo.BrandID));
                                                }
                                            }
                                        }
                                        break;
                                    case PKDLLTypes.Common:
                                        pkCache.CommonAssembly = oAssembly;
                                        break;
                                    case PKDLLTypes.GrilleEngine:
                                        pkCache.GrilleEngineAssembly = oAssembly;
                                        break;
                                    case PKDLLTypes.Library:
                                        pkCache.LibraryAssembly = oAssembly;
                                        break;
                                    case PKDLLTypes.WindowGroup:
                                        pkCache.WindowGroupAssembly = oAssembly;
                                        break;
                                }
                            }
                        }
                        #endregion
                    }
                }
            }
        }
        
        #endregion

        /// <summary>
        /// Sets the brand ID even when no brand with that ID is found; in that case prefix and
        /// folder stay empty while GetPKDataCache still looks up that ID in the cache.
        /// </summary>
        private void SetBrandInformation(int BrandID)
        {
            m_sBrandDllPrefix = string.Empty;
            m_sBrandFolder = string.Empty;
            m_iCurrentBrandID = BrandID;

            if (m_lBrands != null)
            {
                Brand oCurrentBrand = m_lBrands.Find(m_iCurrentBrandID);

                if (oCurrentBrand != null)
                {
                    m_sBrandDllPrefix = string.IsNullOrEmpty(oCurrentBrand.BackendName) ? string.Empty : oCurrentBrand.BackendName + ".";
                    m_sBrandFolder = string.IsNullOrEmpty(oCurrentBrand.BackendName) ? string.Empty : "\\" + oCurrentBrand.BackendName;
                }
            }
        }

        /// <summary>
        /// Handles the types that take an ID and a moniker. Type is matched case-insensitively
        /// through ToLower, so a null Type throws NullReferenceException, and an unrecognised one
        /// returns null.
        /// </summary>
        public object GetObject(string Type, string ID, string Moniker, int BrandID)
        {
            SetBrandInformation(BrandID);

            object oReturnObject = null;
            switch (Type.ToLower())
            {
                case "window":
                    {
                        // int.Parse throws FormatException for a non-numeric ID; only the
                        // parametric case takes ID as a string, and it uses it as the class name.
                        oReturnObject = GetWindowClass(int.Parse(ID), Moniker, false);
                        break;
                    }
                case "windowset":
                    {
                        oReturnObject = GetWindowSetClass(int.Parse(ID), Moniker, false);
                        break;
                    }
                case "parametric":
                    {
                        oReturnObject = GetParametricClass(ID, Moniker, false);
                        break;
                    }
                case "grillepattern":
                    {
                        oReturnObject = GetGrillePatternClass(int.Parse(ID), Moniker, false);
                        break;
                    }
                case "grilleapp":
                    {
                        oReturnObject = GetGrilleAppClass(int.Parse(ID), Moniker, false);
                        break;
                    }
                case "pklibrary":
                    {
                        oReturnObject = GetPKLibraryClass(int.Parse(ID), Moniker);
                        break;
                    }
                default:
                    {
                        break;
                    }
            }

            return oReturnObject;
        }

        /// <summary>
        /// Handles the two types that take an ID but no moniker; any other type string returns
        /// null.
        /// </summary>
        public object GetObject(string Type, string ID, int BrandID)
        {
            SetBrandInformation(BrandID);
            
            object oReturnObject = null;

            switch (Type.ToLower())
            {
                case "grilleengine":
                    {
                        oReturnObject = GetGrilleEngineClass(ID, false);

                        break;
                    }
                // This type string is served by the wrap retriever, so the ID must be a wrap
                // number.
                case "mullwindowgroup":
                    {
                        oReturnObject = GetWrapClass(int.Parse(ID), false);
                        break;
                    }
                default:
                    {
                        break;
                    }
            }

            return oReturnObject;
        }

        /// <summary>
        /// FailedException is filled only on the windowgroup path, which reports load and creation
        /// failures there instead of throwing; library and common failures still throw.
        /// </summary>
        public object GetObject(string Type, int BrandID, out Exception FailedException)
        {
            FailedException = null;
            SetBrandInformation(BrandID);

            switch (Type.ToLower())
            {
                case "library":
                    {
                        return GetLibraryClass(false);
                    }
                case "common":
                    {
                        return GetCommonClass(false);
                    }
                case "windowgroup":
                    {
                        return GetWindowGroupClass(false, out FailedException);
                    }
                default:
                    {
                        return null;
                    }
            }
        }

        /// <summary>
        /// Drops the windowgroup failure, so a caller that needs it must use the overload with the
        /// out parameter.
        /// </summary>
        public object GetObject(string Type, int BrandID)
        {
            Exception ex;
            return GetObject(Type, BrandID, out ex);
        }

        /// <summary>
        /// Each Get*Class wrapper below makes the same check and forwards only the arguments its
        /// VBNET retriever uses; for any other compiled type it throws.
        /// </summary>
        private object GetPKLibraryClass(int ID, string Class)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
                return GetPKLibraryClassVBNET(ID, Class);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetWindowClass(int WID, string Moniker, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetWindowClassVBNET(WID);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetGrilleEngineClass(string Moniker, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetGrilleEngineClassVBNET();
            }
           throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetWindowSetClass(int WSID, string Moniker, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetWindowSetClassVBNET(WSID);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        /// <summary>
        /// The only wrapper whose retriever uses the moniker: the moniker chooses the file, and
        /// Class chooses the type inside it.
        /// </summary>
        private object GetParametricClass(string Class, string Moniker, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetParametricClassVBNET(Class, Moniker);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetGrillePatternClass(int GPI, string Moniker, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetGrillePatternClassVBNET(GPI);
            }
           throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetGrilleAppClass(int GAI, string Moniker, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetGrilleAppClassVBNET(GAI);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetWrapClass(int WrapID, bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetWrapClassVBNET(WrapID);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        /// <summary>
        /// The out parameter is cleared first, so it stays null on the NotSupportedException path.
        /// </summary>
        private object GetWindowGroupClass(bool runAgain, out Exception FailedException)
        {
            FailedException = null;

            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetWindowGroupClassVBNET(out FailedException);
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetCommonClass(bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
               return GetCommonClassVBNET();
            }
           throw new NotSupportedException(GetVsaExceptionMessage());
        }

        private object GetLibraryClass(bool runAgain)
        {
            if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.VBNET)
            {
                return GetLibraryClassVBNET();
            }
            throw new NotSupportedException(GetVsaExceptionMessage());
        }

        /// <summary>
        /// Resolves BaseDLLName to a file or assembly name in one of three ways: NGEN-compliant
        /// name load, versioned full path, or unversioned path. With ReturnNullOnError, any
        /// failure, including a missing version entry, gives null instead of an exception.
        /// </summary>
        private Assembly LoadVBNETAssembly(string BaseDLLName, PKDLLTypes DLLType, string sWithinPKDirectory, bool ReturnNullOnError)
        {
            Assembly oAssembly;

            try
            {
                bool privateBinPathRequired = false;
                string formattedPrivateBinPath = string.Empty;

                string resolvedFileName;

                // A negative PK version or an empty version list skips version lookup entirely.
                if (m_alPKInfo != null && m_alPKInfo.Count > 0 && m_iPKVersion >= 0)
                {
                    // For prefix "Ab.", BaseDLLName "W12.dll" and a type whose integer value is n,
                    // the key is "ab.w12.dll:n". It is lowercased, so the lookup depends on the
                    // list storing its keys in the same lowercase form.
                    string key = (m_sBrandDllPrefix + BaseDLLName + ":" + System.Convert.ToInt32(DLLType).ToString()).ToLower();

                    if (m_alPKInfo.PKDLLInfoByBaseNameAndType.ContainsKey(key))
                    {
                        PKDLLInfoByVersion pkInfo = m_alPKInfo.PKDLLInfoByBaseNameAndType[key];

                        if (pkInfo != null)
                        {
                            // In this mode the file is not loaded by path: a relative probing
                            // directory is built here and the assembly is later loaded by name.
                            if (NGENCompliantPKLoading)
                            {
                                privateBinPathRequired = true;

                                if (!RemoveConfiguratorDirectoryFromPrivateBinPaths)
                                {
                                    formattedPrivateBinPath += PrivatePath + "\\";
                                }

                                // With PrivatePath "bin", DLLPKVersion 7, folder "\Ab" and "\w\",
                                // this builds "bin\PK7\Ab\w\", and the trailing backslash is then
                                // trimmed to "bin\PK7\Ab\w".
                                formattedPrivateBinPath += "PK" + pkInfo.DLLPKVersion.ToString() + m_sBrandFolder + sWithinPKDirectory;

                                if (formattedPrivateBinPath.EndsWith("\\"))
                                {
                                    formattedPrivateBinPath = formattedPrivateBinPath.Substring(0, formattedPrivateBinPath.Length - 1);
                                }

                                resolvedFileName = pkInfo.VersionedDLLName;

                                // Assembly.Load expects a name rather than a file, so a
                                // VersionedDLLName like "W12.DLL" becomes "W12"; the extension
                                // check ignores case.
                                if (resolvedFileName.EndsWith(".DLL", StringComparison.InvariantCultureIgnoreCase))
                                {
                                    resolvedFileName = resolvedFileName.Substring(0, resolvedFileName.Length - 4);
                                }
                            }
                            else
                            {
                                // The result is a full path, e.g. configurator path + "\PK7\Ab\w\"
                                // + VersionedDLLName.
                                resolvedFileName = m_sConfiguratorPath + "\\PK" + pkInfo.DLLPKVersion.ToString() +
                                    m_sBrandFolder + sWithinPKDirectory + pkInfo.VersionedDLLName;
                            }
                        }
                        else
                        {
                            throw new Exception("ERROR - unable to find version information for " + BaseDLLName);
                        }
                    }
                    else
                    {
                        throw new Exception("ERROR - unable to find version information for " + BaseDLLName);
                    }
                }
                else
                {
                    // With no version data the file name is prefixed directly, e.g. base +
                    // "\Ab\w\" + "Ab.W12.dll".
                    resolvedFileName = sBasePath + m_sBrandFolder + sWithinPKDirectory + m_sBrandDllPrefix + BaseDLLName;

                    // Only for a negative PK version is a missing exact file replaced by a
                    // wildcard search; with an empty version list and a non-negative version,
                    // LoadFrom gets the unchecked path.
                    if (m_iPKVersion < 0 && !File.Exists(resolvedFileName))
                    {
                        resolvedFileName = FindFileForTestDirectory(BaseDLLName, sWithinPKDirectory);
                    }
                }

                // The probing path is registered before Assembly.Load so the name can be resolved;
                // the other branches give LoadFrom a file path.
                if (privateBinPathRequired)
                {
                    PrivateBinPathManager.AddPrivateBinPath(formattedPrivateBinPath);
                    oAssembly = Assembly.Load(resolvedFileName);
                }
                else
                {
                    oAssembly = Assembly.LoadFrom(resolvedFileName);
                }
            }
            catch
            {
                // The bare catch also covers the "unable to find version information" exceptions
                // thrown above; the rethrow keeps the original stack.
                if (ReturnNullOnError)
                {
                    oAssembly = null;
                }
                else
                {
                    throw;
                }
            }

            return oAssembly;
        }

        /// <summary>
        /// CreateInstance returns null when the type name is not found, so this turns that case
        /// into an ApplicationException with loader details where they can be found.
        /// </summary>
        private object CreateInstanceOrThrowException(Assembly assembly, string desiredType)
        {
            // The type name is matched without regard to case.
            object instance = assembly.CreateInstance(desiredType, true);

            if (instance == null)
            {
                StringBuilder stringBuilder = new StringBuilder();
                stringBuilder.AppendFormat("Failed to find type {0} in assembly {1}.", desiredType, assembly.Location);
                try
                {
                    // Called only for diagnostics: its return value is not used, and only an
                    // exception adds text to the message.
                    assembly.GetTypes();
                }
                catch (Exception ex)
                {
                    var typeLoadException = ex as ReflectionTypeLoadException;
                    if (typeLoadException != null && typeLoadException.LoaderExceptions != null
                        && typeLoadException.LoaderExceptions.Length != 0)
                    {
                        // Each loader exception is written in full, one after another, after a
                        // header line.
                        stringBuilder.AppendLine().AppendLine("These loader exceptions may help debug the problem:");
                        var loaderExceptions = typeLoadException.LoaderExceptions;
                        foreach (var loaderException in loaderExceptions)
                        {
                            stringBuilder.AppendLine(loaderException.ToString());
                        }
                    }
                    else
                    {
                        stringBuilder.AppendLine().AppendLine("The following exception occurred when trying to retrieve more " +
                            "information about what went wrong:").AppendLine(ex.ToString());
                    }
                }

                // When GetTypes succeeds, the message says only which type was not found in which
                // assembly location.
                throw new ApplicationException(stringBuilder.ToString());
            }

            return instance;
        }

        #region " Instance Retreivers "
        /// <summary>
        /// Wrap number 12 gives file key "WRAP12.dll" and type "WeltaRia.Wrapping.WRAP12"; a cached
        /// entry is used only if it was stored under exactly that BaseDLLName.
        /// </summary>
        private object GetWrapClassVBNET(int WrapID)
        {
            object oReturnClass = null;

            Assembly assembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.WrappingCacheAssembly.ContainsKey("WRAP" + WrapID.ToString() + ".dll"))
            {
                assembly = dataCache.WrappingCacheAssembly["WRAP" + WrapID.ToString() + ".dll"];
            }
            else
            {
                assembly = LoadVBNETAssembly("WRAP" + WrapID.ToString() + ".dll", PKDLLTypes.Wrap, m_sWrappingDirectory, false);
            }

            // LoadVBNETAssembly is called with false and so throws rather than returning null;
            // this check matters only for a null value taken from the cache.
            if (assembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(assembly, "WeltaRia.Wrapping.WRAP" + WrapID.ToString());
            }

            return oReturnClass;
        }

        /// <summary>
        /// Grille app 12 uses "GA12.dll" and type "WeltaRia.GrilleApp.GA12".
        /// </summary>
        private object GetGrilleAppClassVBNET(int GAI)
        {
            object oReturnClass = null;

            Assembly assembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.GrilleAppCacheClass.ContainsKey(GAI))
            {
                // A cache entry is trusted as it stands: if its Assembly is null, the method
                // returns null instead of loading the file. The grille pattern and window
                // retrievers work the same way.
                assembly = dataCache.GrilleAppCacheClass[GAI].Assembly;
            }
            else
            {
                assembly = LoadVBNETAssembly("GA" + GAI.ToString() + ".dll", PKDLLTypes.GrilleApp, m_sGrilleAppDirectory, false);
            }

            if (assembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(assembly, "WeltaRia.GrilleApp.GA" + GAI.ToString());
            }
            
            return oReturnClass;
        }

        private object GetGrillePatternClassVBNET(int GPI)
        {
            object oReturnClass = null;

            Assembly assembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.GrillePatternCacheClass.ContainsKey(GPI))
            {
                assembly = dataCache.GrillePatternCacheClass[GPI].Assembly;
            }
            else
            {
                assembly = LoadVBNETAssembly("GP" + GPI.ToString() + ".dll", PKDLLTypes.GrillePattern, m_sGrillePatternDirectory, false);
            }

            if (assembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(assembly, "WeltaRia.GrillePattern.GP" + GPI.ToString());
            }
            
            return oReturnClass;
        }

        /// <summary>
        /// For moniker "a/b/12" the file is "P12.dll", while the type is "WeltaRia.Parametrics."
        /// plus Class, so one parametric file can serve several classes.
        /// </summary>
        private object GetParametricClassVBNET(string Class, string Moniker)
        {
            object oReturnClass = null;

            Assembly assembly;
            PKCachedData dataCache = GetPKDataCache();
            string fileName = "P" + GetFileNameFromMoniker(Moniker) + ".dll";
            if (dataCache != null && dataCache.ParametricCacheAssembly.ContainsKey(fileName))
            {
                assembly = dataCache.ParametricCacheAssembly[fileName];
            }
            else
            {
                assembly = LoadVBNETAssembly("P" + GetFileNameFromMoniker(Moniker) + ".dll", PKDLLTypes.Parametric, m_sParametricDirectory, false);
            }

            if (assembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(assembly, "WeltaRia.Parametrics." + Class);
            }

            return oReturnClass;
        }

        /// <summary>
        /// Returns the assembly of the cached per-ID list when one exists, or loads
        /// "PK&lt;ID&gt;.dll" from the library directory.
        /// </summary>
        private Assembly GetPKLibraryAssemblyVBNET(int ID)
        {
            Assembly assembly;

            PKCachedData dataCache = GetPKDataCache();
            string fileName = "PK" + ID.ToString() + ".dll";

            if (dataCache != null && dataCache.PKLibraryCacheClass.ContainsKey(ID))
            {
                assembly = dataCache.PKLibraryCacheClass[ID].Assembly;
            }
            else
            {
                assembly = LoadVBNETAssembly(fileName, PKDLLTypes.PKLibrary, m_sLibraryDirectory, false);
            }
            return assembly;
        }

        /// <summary>
        /// Class is appended to "WeltaRia.PKLibrary.", so one library assembly can give any of its
        /// classes by name.
        /// </summary>
        private object GetPKLibraryClassVBNET(int ID, string Class)
        {
            object oReturnClass = null;

            Assembly assembly = GetPKLibraryAssemblyVBNET(ID);

            if (assembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(assembly, "WeltaRia.PKLibrary." + Class);
            }

            return oReturnClass;
        }

        /// <summary>
        /// A null cached LibraryAssembly, unlike the ID-keyed types, causes a load from disk.
        /// </summary>
        private object GetLibraryClassVBNET()
        {
            object oReturnClass = null;

            Assembly oAssembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.LibraryAssembly != null)
            {
                oAssembly = dataCache.LibraryAssembly;
            }
            else
            {
                oAssembly = LoadVBNETAssembly("Library.dll", PKDLLTypes.Library, m_sLibraryDirectory, false);
            }

            if (oAssembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(oAssembly, "WeltaRia.Library.Library");
            }

            return oReturnClass;
        }

        /// <summary>
        /// Uses the same cache-or-load rule as the library retriever, with "Common.dll" and type
        /// "WeltaRia.Common.Common".
        /// </summary>
        private object GetCommonClassVBNET()
        {
            object oReturnClass = null;

            Assembly oAssembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.CommonAssembly != null)
            {
                oAssembly = dataCache.CommonAssembly;
            }
            else
            {
                oAssembly = LoadVBNETAssembly("Common.dll", PKDLLTypes.Common, m_sCommonDirectory, false);
            }

            if (oAssembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(oAssembly, "WeltaRia.Common.Common");
            }

            return oReturnClass;
        }

        /// <summary>
        /// Every exception, from loading or from instance creation, is caught and handed back in
        /// FailedException, with null returned.
        /// </summary>
        private object GetWindowGroupClassVBNET(out Exception FailedException)
        {
            FailedException = null;
            object oReturnClass = null;

            try
            {
                Assembly oAssembly;
                PKCachedData dataCache = GetPKDataCache();

                // During cache building a missing WindowGroup file is stored as null; that null is
                // not treated as a cache hit, so the file is tried again here, this time with
                // exceptions.
                if (dataCache != null && dataCache.WindowGroupAssembly != null)
                {
                    oAssembly = dataCache.WindowGroupAssembly;
                }
                else
                {
                    oAssembly = LoadVBNETAssembly("WindowGroup.dll", PKDLLTypes.WindowGroup, m_WindowgroupDirectory, false);
                }

                if (oAssembly != null)
                {
                    oReturnClass = CreateInstanceOrThrowException(oAssembly, "WeltaRia.VSAWindowGroup.WindowGroup");
                }
            }
            catch (Exception exp)
            {
                FailedException = exp;
            }

            return oReturnClass;
        }

        /// <summary>
        /// A null cached GrilleEngineAssembly leads to a load of "GrilleEngine.dll".
        /// </summary>
        private object GetGrilleEngineClassVBNET()
        {
            object oReturnClass = null;

            Assembly oAssembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.GrilleEngineAssembly != null)
            {
                oAssembly = dataCache.GrilleEngineAssembly;
            }
            else
            {
                oAssembly = LoadVBNETAssembly("GrilleEngine.dll", PKDLLTypes.GrilleEngine, m_GrilleEngineDirectory, false);
            }

            if (oAssembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(oAssembly, "WeltaRia.GrilleEngine.VSAGrilleEngine");
            }

            return oReturnClass;
        }

        /// <summary>
        /// Unlike the other retrievers, a null assembly from either source throws
        /// ApplicationException naming the key or file.
        /// </summary>
        private object GetWindowSetClassVBNET(int WSID)
        {
            object oReturnClass = null;

            Assembly oAssembly;
            PKCachedData dataCache = GetPKDataCache();
            string fileName = "WS" + WSID.ToString() + ".dll";

            if (dataCache != null && dataCache.WindowsetCacheAssembly.ContainsKey(fileName))
            {
                oAssembly = dataCache.WindowsetCacheAssembly[fileName];

                if (oAssembly == null)
                {
                    throw new ApplicationException("Cached assembly is null for key " + fileName);
                }
            }
            else
            {
                oAssembly = LoadVBNETAssembly("WS" + WSID.ToString() + ".dll", PKDLLTypes.WindowSet, m_sWindowsetDirectory, false);
                if(oAssembly == null)
                {
                    throw new ApplicationException("Assembly is null for file name WS" + WSID.ToString() + ".dll");
                }
            }

            if (oAssembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(oAssembly, "WeltaRia.LoadedWindowSets.WSID" + WSID.ToString());
            }

            return oReturnClass;
        }

        /// <summary>
        /// Window 12 uses "W12.dll" and type "WeltaRia.LoadedWindows.WID12".
        /// </summary>
        private object GetWindowClassVBNET(int WID)
        {
            object oReturnClass = null;

            Assembly oAssembly;
            PKCachedData dataCache = GetPKDataCache();

            if (dataCache != null && dataCache.WindowCacheClass.ContainsKey(WID))
            {
                oAssembly = dataCache.WindowCacheClass[WID].Assembly;
            }
            else
            {
                oAssembly = LoadVBNETAssembly("W" + WID.ToString() + ".dll", PKDLLTypes.Window, m_sWindowDirectory, false);
            }

            if (oAssembly != null)
            {
                oReturnClass = CreateInstanceOrThrowException(oAssembly, "WeltaRia.LoadedWindows.WID" + WID.ToString());
            }
            
            return oReturnClass;
        }
        #endregion

        /// <summary>
        /// Wildcard fallback for unversioned loading: it returns the first match in the brand's
        /// type directory, or throws when there is none.
        /// </summary>
        private string FindFileForTestDirectory(string DLLName, string DirectoryName)
        {
            // Cuts at the first dot, so "W12.dll" with prefix "Ab." gives "Ab.W12"; a name with no
            // dot makes Substring throw ArgumentOutOfRangeException.
            string fileNameWithoutExtension = m_sBrandDllPrefix + DLLName.Substring(0, DLLName.IndexOf("."));
            string DirectoryPath = sBasePath + m_sBrandFolder + DirectoryName;
            // The pattern "Ab.W12.*dll" matches names such as "Ab.W12.dll" and "Ab.W12.3.dll";
            // when several match, files[0] is whichever GetFiles lists first.
            string[] files = System.IO.Directory.GetFiles(DirectoryPath, fileNameWithoutExtension + @".*dll");
            if (files.Length >= 1)
            {
                return files[0];
            }
            else
            {
                throw new Exception("ERROR - unable to find DLL " + DirectoryPath + "\\" + fileNameWithoutExtension + ".*dll");
            }
        }

        /// <summary>
        /// Keeps the text after the last slash, e.g. "a/b/12" gives "12"; with no slash LastIndexOf
        /// returns -1, Remove(0, 0) changes nothing, and the whole moniker is returned.
        /// </summary>
        private string GetFileNameFromMoniker(string moniker)
        {
            string mk = moniker;
            int pos = mk.LastIndexOf("/");

            return mk.Remove(0, pos + 1);
        }

        /// <summary>
        /// Returns null when no cache was installed or the current brand has no entry; every
        /// retriever then loads from disk on each call.
        /// </summary>
        private PKCachedData GetPKDataCache()
        {
            PKCachedData oPKCachedData = null;

            if (m_oPKDataCache != null && m_oPKDataCache.BrandCache.ContainsKey(m_iCurrentBrandID))
            {
                oPKCachedData = m_oPKDataCache.BrandCache[m_iCurrentBrandID];
            }

            return oPKCachedData;
        }

        /// <summary>
        /// Logs the file name of a loaded assembly, or "Brand&lt;id&gt;" when it is null. That id
        /// is m_iCurrentBrandID, which GeneratePKCacheForBrand does not set.
        /// </summary>
        private void LogPKCacheAssemblyLoading(PKDLLTypes dllType, int dllID, Assembly assembly)
        {
            if ((m_eTraceLog & PKCacheLogLevels.AssemblyLoading) == PKCacheLogLevels.AssemblyLoading)
            {
                string filename;

                if (assembly != null)
                {
                    filename = System.IO.Path.GetFileName(assembly.Location);
                }
                else
                {
                    filename = "Brand" + m_iCurrentBrandID.ToString();
                }

                filename = filename + "; ID=" + dllID.ToString();

                TraceTool.TTrace.Debug.Send("Loaded Assembly: " + dllType.ToString(),filename);                
            }
        }

        private void LogPKCacheMRULoading(PKDLLTypes dllType, int dllID, int brandID)
        {
            if ((m_eTraceLog & PKCacheLogLevels.MRULoading) == PKCacheLogLevels.MRULoading)
            {
                // Produces a detail string such as "Brand=3; ID=12".
                string brdId = "Brand=" + brandID.ToString() ;

                brdId = brdId + "; ID=" + dllID.ToString();

                TraceTool.TTrace.Debug.Send("Loaded : " + dllType.ToString() + " from dat file", brdId);
            }
        }

        #endregion


        /// <summary>
        /// The copy has the same settings but gets null for the cache object, so every lookup on it
        /// loads from disk; its brand state starts at the constructor defaults.
        /// </summary>
        public object Clone()
        {
            TelvoTia clone = new TelvoTia();
            
            // Passing the already-derived NGEN flag through Initialize again gives the same value,
            // because the same conditions are applied to it once more.
            clone.Initialize(mbDebug, null, sBasePath, null, m_sConfiguratorPath, m_alPKInfo, Convert.ToInt32(m_eCompiledPKDLLTypes),
                null, m_lBrands, m_iPKVersion, Remote, UseCTest, PrivatePath, NGENCompliantPKLoading, RemoveConfiguratorDirectoryFromPrivateBinPaths, m_eTraceLog, false);

            return clone;
        }
    }
}
