/*
 * Compiles the VB.NET plug-in assemblies of a database, or of one brand, with the VBNETCompile
 * helper. A CompilePKOptions object picks which groups to build. CompileVBNETPK.Compile then runs
 * the selected groups in a fixed order: Library, PKLibrary, WindowGroup, Common, parametrics,
 * grille apps, grille patterns, grille engine, wrapping, windows, window sets, and finally any
 * individually listed items. For each item it loads the script and project from the database or
 * from disk. It can serialize database data into a temporary Injected.bin that is passed to the
 * compiler and then deleted. Library, PKLibrary and Common get explicit base addresses that
 * advance by each produced file's size. Progress is reported through Message and the
 * CompileMessage event.
 */
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.CreateNewPK;
using WeltaRia;
using WeltaRia.Data;
using WeltaRiaEditor.Data;
using System;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Settings read by CompileVBNETPK. Each Compile* flag turns on one group in Compile. The other
    /// members control the compiler, data injection, where source is read from, translations, and
    /// an optional list of single items to rebuild.
    /// </summary>
    public class CompilePKOptions
    {
        /// <summary>
        /// Passed straight to the VBNETCompile constructor for every assembly built.
        /// </summary>
        public bool GeneratePDB { get; set; }
        private int m_iPKVersion;
        /// <summary>
        /// Passed as the version argument to VBNETCompile. This is separate from the PK version
        /// that Initialize gives to the data-access layer, which comes from the brand.
        /// </summary>
        public int PKVersion
        {
            get { return m_iPKVersion; }
            set { m_iPKVersion = value; }
        }

        private bool m_bInjectDBData;
        /// <summary>
        /// When true, each injecting group writes its items' database data to a temporary file
        /// before compiling and hands that file to the compiler as an extra resource.
        /// </summary>
        public bool InjectDBData
        {
            get { return m_bInjectDBData; }
            set { m_bInjectDBData = value; }
        }

        private bool m_bAddTraceStatements;
        public bool AddTraceStatements
        {
            get { return m_bAddTraceStatements; }
            set { m_bAddTraceStatements = value; }
        }

        private bool m_bCompileLibrary;
        /// <summary>
        /// Library, Common and PKLibrary must all be true for Compile to keep the sequential base
        /// addresses. If any one is false, Compile switches to random base addresses.
        /// </summary>
        public bool CompileLibrary
        {
            get { return m_bCompileLibrary; }
            set { m_bCompileLibrary = value; }
        }
        private bool m_bCompilePKLibrary;
        public bool CompilePKLibrary
        {
            get { return m_bCompilePKLibrary; }
            set { m_bCompilePKLibrary = value; }
        }
        private bool m_bCompileWindowGroup;
        public bool CompileWindowGroup
        {
            get { return m_bCompileWindowGroup; }
            set { m_bCompileWindowGroup = value; }
        }
        private bool m_bCompileCommon;
        public bool CompileCommon
        {
            get { return m_bCompileCommon; }
            set { m_bCompileCommon = value; }
        }
        private bool m_bCompileParametric;
        public bool CompileParametric
        {
            get { return m_bCompileParametric; }
            set { m_bCompileParametric = value; }
        }
        private bool m_bCompileGrilleApps;
        public bool CompileGrilleApps
        {
            get { return m_bCompileGrilleApps; }
            set { m_bCompileGrilleApps = value; }
        }
        private bool m_bCompileGrillePatterns;
        public bool CompileGrillePatterns
        {
            get { return m_bCompileGrillePatterns; }
            set { m_bCompileGrillePatterns = value; }
        }
        private bool m_bCompileGrilleEngine;
        public bool CompileGrilleEngine
        {
            get { return m_bCompileGrilleEngine; }
            set { m_bCompileGrilleEngine = value; }
        }
        private bool m_bCompileWrapping;
        public bool CompileWrapping
        {
            get { return m_bCompileWrapping; }
            set { m_bCompileWrapping = value; }
        }
        private bool m_bCompileWindows;
        public bool CompileWindows
        {
            get { return m_bCompileWindows; }
            set { m_bCompileWindows = value; }
        }
        private bool m_bCompileWindowSets;
        public bool CompileWindowSets
        {
            get { return m_bCompileWindowSets; }
            set { m_bCompileWindowSets = value; }
        }
        private SourceCodeLocation m_eSourceCodeLocation;
        /// <summary>
        /// FromDB forces source and project to be read from the database. Any other value reads
        /// from disk when the item's source file exists.
        /// </summary>
        public SourceCodeLocation SourceCodeLocation
        {
            get { return m_eSourceCodeLocation; }
            set { m_eSourceCodeLocation = value; }
        }

        private bool m_bIncludeTranslations;
        /// <summary>
        /// Read only in Initialize. When it is false no Translator is built, and serialization tags
        /// receive a null translator.
        /// </summary>
        public bool IncludeTranslations
        {
            get { return m_bIncludeTranslations; }
            set { m_bIncludeTranslations = value; }
        }

        private bool m_bNextAllClick;
        public bool NextAllClick
        {
            get { return m_bNextAllClick; }
            set { m_bNextAllClick = value; }
        }

        private SourceCodeInfoList m_lSSIs;
        /// <summary>
        /// Items compiled one by one after all groups. Compile skips the step when this is null or
        /// empty.
        /// </summary>
        public SourceCodeInfoList SourceCodeInfoItems
        {
            get { return m_lSSIs; }
            set { m_lSSIs = value; }
        }

    }
    /// <summary>
    /// Runs a compile for the main database, or for one brand after SetBrandInformation. The
    /// connection, source path, data-access object, translator and base-address state set by
    /// Initialize are shared by every Compile* method.
    /// </summary>
    public class CompileVBNETPK
    {
        private string _mainPKConnectionString;
        private string _brabeRenConnectionString;
        /// <summary>
        /// Recreated on every Initialize, and the previous instance is disposed first. It supplies
        /// the data serialized into injected files.
        /// </summary>
        private WeltaRia.Data.RemoteDataAccess _configuratorRDA = null;

        private string _message;
        private CompilePKOptions _options;
        private SourceCodeHelper _sourceCodeHelper;
        private string _sourceCodePath;
        /// <summary>
        /// Null unless IncludeTranslations was set at the last Initialize.
        /// </summary>
        private WeltaRia.Translator _translator;

        private string _appPath;
        private string _userFilesPath;

        private bool _useRoslynCompiler;

        // Base address to be assigned to each DB file being compiled.
        private bool _useRandomBaseAddresses;
        /// <summary>
        /// Next base address handed to GetBaseAddressForCompile. UpdateStartingBaseAddress advances
        /// it after each addressed assembly. It stays 0 in the constructor path and is set only for
        /// brands.
        /// </summary>
        private int _startingBaseAddress;
        /// <summary>
        /// MIN_BASE_ADDRESS and MAX_BASE_ADDRESS are passed as the allowed range to every
        /// GetBaseAddressForCompile call.
        /// </summary>
        private const int MIN_BASE_ADDRESS = 0x10000000;
        private const int MAX_BASE_ADDRESS = 0x5CFF0000;
        /// <summary>
        /// Default start for brand ID 0 when the brand has no start of its own and random addresses
        /// are off.
        /// </summary>
        private const int RESERVED_BASE_ADDRESS = 0x5D000000;
        /// <summary>
        /// Raised on every SetMessage with empty EventArgs; subscribers read the text from Message.
        /// </summary>
        public event EventHandler CompileMessage;
        /// <summary>
        /// Offset subtracted from RESERVED_BASE_ADDRESS for other brands. For example, 0x5D000000 -
        /// 0x3000000 gives a start of 0x5A000000.
        /// </summary>
        private const int CHUNK_BASE_ADDRESS = 0x3000000;

        /// <summary>
        /// Builds for the non-branded main database. Initialize(null, …) uses the main connection
        /// string and PK version -1, leaves random addresses off, and keeps sourceCodePath
        /// unchanged.
        /// </summary>
        public CompileVBNETPK(string paradigmPlusConnectionStringSQL, CompilePKOptions options, string sourceCodePath, string braberenConnectionString, string appPath, string userFilesPath,bool useRoslynCompiler)
        {
            _mainPKConnectionString = paradigmPlusConnectionStringSQL;
            this._brabeRenConnectionString = braberenConnectionString;
            _options = options;

            _appPath = appPath;
            _userFilesPath = userFilesPath;
            _useRoslynCompiler = useRoslynCompiler;

            // Needs _options set first, because Initialize reads IncludeTranslations.
            Initialize(null, sourceCodePath);
        }

        /// <summary>
        /// With a null brand, sets up the main database. With a brand, takes the brand's
        /// connection, PK version, base-address settings and, except for main or hot-fix main
        /// databases, a backend-named subfolder of the source path.
        /// </summary>
        private void Initialize(Brand brandToCompile, string nonBrandedSourceCodePath)
        {
            string brandFromBackend = String.Empty;
            string sqlConnectionString = this._mainPKConnectionString;
            int pkVersion = -1;
            if (brandToCompile != null)
            {
                if (!brandToCompile.IsHotFixMainDB && !brandToCompile.IsMainDB)
                {
                    // Path.Combine with the empty default leaves nonBrandedSourceCodePath as is,
                    // so only non-main brands compile from a backend subfolder.
                    brandFromBackend = brandToCompile.BackendName;
                }

                sqlConnectionString = brandToCompile.SqlConnectionString;
                // Brand PK version 0 becomes -1; any other value is negated, so 7 becomes -7.
                pkVersion = brandToCompile.PKVersion.Equals(0) ? -1 : -(brandToCompile.PKVersion);
                _useRandomBaseAddresses = brandToCompile.UseRandomBaseAddresses;
                _startingBaseAddress = brandToCompile.StartingBaseAddress;
                // A start is filled in only when the brand uses fixed addresses and has no start
                // configured. A configured nonzero start, or random mode, is kept.
                if (!_useRandomBaseAddresses && _startingBaseAddress == 0)
                {
                    if (brandToCompile.BrandID == 0)
                    {
                        _startingBaseAddress = RESERVED_BASE_ADDRESS;
                    }
                    else
                    {
                        _startingBaseAddress = (RESERVED_BASE_ADDRESS - CHUNK_BASE_ADDRESS);
                    }
                }
            }

            _sourceCodeHelper = new SourceCodeHelper(sqlConnectionString, brandToCompile, false, _appPath, _userFilesPath);

            // Example: path C:\Src with backend Acme gives C:\Src\Acme; for the main database the
            // path stays C:\Src.
            _sourceCodePath = System.IO.Path.Combine(nonBrandedSourceCodePath, brandFromBackend);
            // Disposes the previous data-access object, so calling SetBrandInformation again for
            // another brand does not leave the earlier connection setup behind.
            if (_configuratorRDA != null)
            {
                _configuratorRDA.Dispose();
            }
            _configuratorRDA = new WeltaRia.Data.RemoteDataAccess();
            _configuratorRDA.Initialize(sqlConnectionString, null, null, null, null, null, null, null, WeltaRia.PKDataMethods.Disabled, null, pkVersion,
                                        null, DateTime.MinValue, DateTime.MinValue, false, null, null, 0, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null,
                                        null, null, null, null, null, DateTime.Today, null, new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet(), default(WebConfiguratorContext));
            _configuratorRDA.NoPkDLLs = true; //Because we want to compile the plugins using ACDB
            // The old translator is always released, even when IncludeTranslations is now false,
            // so a previous brand's translator never carries over.
            DisposeTranslator();

            //Need to build the translator for each brand, since
            //everyone will have their own special ACObjects / Tables
            // To create the translator - we need the MainDB connection string and the BrabeRen connection string
            if (_options.IncludeTranslations)
            {
                // Built against this brand's database plus the separate BrabeRen connection.
                _translator = new WeltaRia.Translator(new SqlConnection(sqlConnectionString), true, new SqlConnection(this._brabeRenConnectionString));
            }
        }

        /// <summary>
        /// Guarded by a static lock object, so reads and writes are serialized across all
        /// instances, not just this one.
        /// </summary>
        public string Message
        {
            get
            {
                lock (_lockObject)
                {
                    return _message;
                }
            }
            set
            {
                lock (_lockObject)
                {
                    _message = value;
                }
            }
        }

        /// <summary>
        /// Must be called before Compile for each brand. It replaces the options and rebuilds every
        /// brand-dependent member through Initialize.
        /// </summary>
        public void SetBrandInformation(Brand brandToCompile, string sourceCodePath, CompilePKOptions brandOptions)
        {
            _options = brandOptions;
            Initialize(brandToCompile, sourceCodePath);
        }

        /// <summary>
        /// Returns true when every selected step finished. The first exception stops the remaining
        /// steps; its message becomes Message and false is returned.
        /// </summary>
        public bool Compile()
        {
            bool bRtVal = true;

            SetMessage(Resources.Strings.StartingCompile);

            // This sets the field and never resets it here. Only a later Initialize with a brand
            // assigns it again, so in the constructor path random mode stays on for later Compile
            // calls.
            if (!_options.CompileLibrary || !_options.CompileCommon || !_options.CompilePKLibrary)
            {
                // If not running a full branding then we need to use random base addresses for these dlls
                // else we will have a conflict.
                _useRandomBaseAddresses = true;
            }
            try
            {
                // Library, PKLibrary and Common each take the current _startingBaseAddress and
                // then advance it. Running them in this order gives them consecutive address
                // ranges.
                if (_options.CompileLibrary) { CompileLibrary(); }
                if (_options.CompilePKLibrary) { CompilePKLibrary(); }
                if (_options.CompileWindowGroup) { CompileWindowGroup(); }
                if (_options.CompileCommon) { CompileCommon(); }
                if (_options.CompileParametric) { CompileParametrics(); }
                if (_options.CompileGrilleApps) { CompileGrilleApps(); }
                if (_options.CompileGrillePatterns) { CompileGrillePatterns(); }
                if (_options.CompileGrilleEngine) { CompileGrilleEngine(); }
                if (_options.CompileWrapping) { CompileWrapping(); }
                if (_options.CompileWindows) { CompileWindows(); }
                if (_options.CompileWindowSets) { CompileWindowsets(); }
                
                // Compile Individual SSIs.
                if (_options.SourceCodeInfoItems != null && _options.SourceCodeInfoItems.Count > 0)
                {
                    CompileIndividualSSIs();
                }

                // The empty message comes before the finish text, so listeners see a blank update
                // first.
                SetMessage("");
                SetMessage(Resources.Strings.CompileFinished);
            }
            catch (Exception ex)
            {
                SetMessage(ex.Message);
                bRtVal = false;
            }
            return bRtVal;
        }

        /// <summary>
        /// Releases the translator and data-access object. The fields are nulled, so a second call
        /// does nothing.
        /// </summary>
        public void Dispose()
        {
            DisposeTranslator();
            if (_configuratorRDA != null)
            {
                _configuratorRDA.Dispose();
                _configuratorRDA = null;
            }
        }

        private void DisposeTranslator()
        {
            if (_translator != null)
            {
                _translator.Dispose();
                _translator = null;
            }
        }
        /// <summary>
        /// Grille patterns use the injection cycle shared by the other injecting groups. One
        /// temporary folder is made per group, Injected.bin is rewritten and deleted per item, and
        /// the finally block removes the folder even when a compile throws.
        /// </summary>
        private void CompileGrillePatterns()
        {
            SetMessage(Resources.Strings.GettingGrillePatterns);
            //Brands will do SourceFileExists to determine where to get the source from
            //override that because we only care where the user wants to compile from
            SourceCodeInfoList ssis = _sourceCodeHelper.GetGrillePatternsSourceCodeInfo(_sourceCodePath, true);

            //Where to put the injected one
            string injectedLocation = GetInjectedFileLocation();

            try
            {
                foreach (SourceCodeInfo ssi in ssis)
                {
                    string script, project;
                    LoadScriptAndProject(ssi, out script, out project);

                    // Items with a missing or empty script or project are skipped without a
                    // message.
                    if (script != null && script.Length > 0 && project != null && project.Length > 0)
                    {
                        SetMessage(string.Format(Resources.Strings.CompilingGrillePattern, ssi.ID.ToString()));
                        if (_options.InjectDBData)
                        {
                            GrillePatternDataWrapper gpdw = new GrillePatternDataWrapper();
                            // Only the question data is injected for a grille pattern.
                            gpdw.Questions = _configuratorRDA.GetGrillePatternQuestions(ssi.ID, -1, -1);
                            gpdw.GetBinarySerialization(new PKDataSerializationTag(_translator), injectedLocation);
                        }
                        // The injected path is passed even when InjectDBData is false and no file
                        // was written.
                        CompileAndSave(script, project, ssi, null, injectedLocation);
                        // Deleted after each item, so the next item's serialization starts without
                        // a previous item's file.
                        DeleteInjectedFile(injectedLocation);
                    }
                }
            }
            finally
            {
                DeleteInjectedFolder(System.IO.Path.GetDirectoryName(injectedLocation));
            }
        }
        /// <summary>
        /// Same per-item injection cycle as grille patterns, but the source list is fetched without
        /// the extra argument and the questions come from GetGrilleAppQuestions.
        /// </summary>
        private void CompileGrilleApps()
        {
            SetMessage(Resources.Strings.GettingGrilleApps);

            SourceCodeInfoList ssis = _sourceCodeHelper.GetGrilleAppsSourceCodeInfo(_sourceCodePath);

            //Where to put the injected one
            string injectedLocation = GetInjectedFileLocation();

            try
            {
                foreach (SourceCodeInfo ssi in ssis)
                {
                    string script, project;
                    LoadScriptAndProject(ssi, out script, out project);

                    if (script != null && script.Length > 0 && project != null && project.Length > 0)
                    {
                        SetMessage(string.Format(Resources.Strings.CompilingGrilleApp, ssi.ID.ToString()));
                        if (_options.InjectDBData)
                        {
                            GrilleAppDataWrapper gpdw = new GrilleAppDataWrapper();
                            gpdw.Questions = _configuratorRDA.GetGrilleAppQuestions(ssi.ID, -1, -1);
                            gpdw.GetBinarySerialization(new PKDataSerializationTag(_translator), injectedLocation);
                        }

                        CompileAndSave(script, project, ssi, null, injectedLocation);

                        DeleteInjectedFile(injectedLocation);
                    }
                }
            }
            finally
            {
                DeleteInjectedFolder(System.IO.Path.GetDirectoryName(injectedLocation));
            }
        }
        /// <summary>
        /// Parametrics are compiled without injected data and without a temporary folder.
        /// </summary>
        private void CompileParametrics()
        {
            SetMessage(Resources.Strings.GettingParametrics);
            SourceCodeInfoList ssis = _sourceCodeHelper.GetParametricSourceCodeInfo(_sourceCodePath);
            foreach (SourceCodeInfo ssi in ssis)
            {
                string script, project;
                LoadScriptAndProject(ssi, out script, out project);

                if (script != null && script.Length > 0 && project != null && project.Length > 0)
                {
                    SetMessage(string.Format(Resources.Strings.CompilingParametric, ssi.ID.ToString()));

                    CompileAndSave(script, project, ssi);
                }
            }
        }
        /// <summary>
        /// Window sets inject three pieces of data per item: layout questions, dimensions and
        /// system settings, all looked up by the item's ID.
        /// </summary>
        private void CompileWindowsets()
        {
            SetMessage(Resources.Strings.GettingWindowsets);
            SourceCodeInfoList ssis = _sourceCodeHelper.GetWindowsetsSourceCodeInfo(_sourceCodePath);

            //Where to put the injected one
            string injectedLocation = GetInjectedFileLocation();

            try
            {
                foreach (SourceCodeInfo ssi in ssis)
                {
                    string script, project;
                    LoadScriptAndProject(ssi, out script, out project);
                    if (script != null && script.Length > 0 && project != null && project.Length > 0)
                    {
                        SetMessage(string.Format(Resources.Strings.CompilingWindowset, ssi.ID.ToString()));
                        if (_options.InjectDBData)
                        {
                            WindowSetDataWrapper wsdw = new WindowSetDataWrapper();
                            wsdw.Questions = _configuratorRDA.GetWindowSetLayoutQuestions(ssi.ID);
                            wsdw.Dimensions = _configuratorRDA.GetWindowSetDimensions(ssi.ID);
                            wsdw.SystemSettings = _configuratorRDA.GetWindowSetSystemSettings(ssi.ID);

                            wsdw.GetBinarySerialization(new PKDataSerializationTag(_translator), injectedLocation);
                        }
                        CompileAndSave(script, project, ssi, null, injectedLocation);
                        DeleteInjectedFile(injectedLocation);
                    }
                }
            }
            finally
            {
                DeleteInjectedFolder(System.IO.Path.GetDirectoryName(injectedLocation));
            }
        }

        /// <summary>
        /// Windows load the whole window object once and copy seven of its members into the
        /// wrapper, so the injected file carries questions, dimensions, detached answers, object
        /// type, system settings, wrap ID and wrapping group.
        /// </summary>
        private void CompileWindows()
        {
            SetMessage(Resources.Strings.GettingWindows);
            SourceCodeInfoList ssis = _sourceCodeHelper.GetWindowsSourceCodeInfo(_sourceCodePath);

            //Where to put the injected one
            string injectedLocation = GetInjectedFileLocation();

            try
            {
                foreach (SourceCodeInfo ssi in ssis)
                {
                    string script, project;
                    LoadScriptAndProject(ssi, out script, out project);
                    if (script != null && script.Length > 0 && project != null && project.Length > 0)
                    {
                        SetMessage(string.Format(Resources.Strings.CompilingWindow, ssi.ID));
                        if (_options.InjectDBData)
                        {
                            // GetWindow's result is cast to AWindow. Anything else throws
                            // InvalidCastException, which ends the whole Compile run.
                            AWindow win = (AWindow)_configuratorRDA.GetWindow(ssi.ID);
                            WindowDataWrapper wdw = new WindowDataWrapper();

                            wdw.Questions = win.QuestionGroups;
                            wdw.Dimensions = win.Dimensions;
                            wdw.DetachedAnswers = win.DetachedAnswers;
                            wdw.ObjectType = win.ObjectType;
                            wdw.SystemSettings = win.SystemSettings;
                            wdw.WrapID = win.WrapID;
                            wdw.WrappingQAGroup = win.WrappingQAGroup;

                            wdw.GetBinarySerialization(new PKDataSerializationTag(_translator), injectedLocation);
                        }
                        CompileAndSave(script, project, ssi, null, injectedLocation);
                        DeleteInjectedFile(injectedLocation);
                    }
                }
            }
            finally
            {
                DeleteInjectedFolder(System.IO.Path.GetDirectoryName(injectedLocation));
            }
        }
        /// <summary>
        /// Wrapping injects only the questions returned for the item's ID.
        /// </summary>
        private void CompileWrapping()
        {
            SetMessage(Resources.Strings.GettingWrapping);
            SourceCodeInfoList ssis = _sourceCodeHelper.GetWrappingSourceCodeInfo(_sourceCodePath);

            //Where to put the injected one
            string injectedLocation = GetInjectedFileLocation();

            try
            {
                foreach (SourceCodeInfo ssi in ssis)
                {
                    string script, project;
                    LoadScriptAndProject(ssi, out script, out project);
                    if (script != null && script.Length > 0 && project != null && project.Length > 0)
                    {
                        SetMessage(string.Format(Resources.Strings.CompilingWrapping, ssi.ID.ToString()));
                        if (_options.InjectDBData)
                        {
                            WrappingDataWrapper wdw = new WrappingDataWrapper();
                            wdw.Questions = _configuratorRDA.GetWrappingQuestions(ssi.ID, -1);
                            wdw.GetBinarySerialization(new PKDataSerializationTag(_translator), injectedLocation);
                        }
                        CompileAndSave(script, project, ssi, null, injectedLocation);
                        DeleteInjectedFile(injectedLocation);
                    }
                }
            }
            finally
            {
                DeleteInjectedFolder(System.IO.Path.GetDirectoryName(injectedLocation));
            }
        }
        /// <summary>
        /// A single grille-engine item with no data injection and no base address.
        /// </summary>
        private void CompileGrilleEngine()
        {
            SetMessage(Resources.Strings.GettingGrilleEngine);
            SourceCodeInfo ssi = _sourceCodeHelper.GetGrilleEngineSourceCodeInfo(_sourceCodePath);
            string script, project;
            LoadScriptAndProject(ssi, out script, out project);

            if (script != null && script.Length > 0 && project != null && project.Length > 0)
            {
                SetMessage(Resources.Strings.CompilingGrilleEngine);
                CompileAndSave(script, project, ssi);
            }
        }

        /// <summary>
        /// Each PK library gets its own address. The value is computed from the current start, and
        /// the start is then moved past the produced DLL, so several libraries follow one another
        /// in address space.
        /// </summary>
        private void CompilePKLibrary()
        {
            SetMessage(Resources.Strings.GettingPKLibrary);
            SourceCodeInfoList ssis = _sourceCodeHelper.GetPKLibrarySourceCodeInfo(_sourceCodePath);
            foreach (SourceCodeInfo ssi in ssis)
            {
                string script, project;
                LoadScriptAndProject(ssi, out script, out project);
                if (script != null && script.Length > 0 && project != null && project.Length > 0)
                {
                    SetMessage(string.Format(Resources.Strings.CompilingPKLibrary, ssi.ID.ToString()));

                    int? assemblyBase = null;

                    // Compute the new address before the compile operation.
                    assemblyBase = VBNETCompile.GetBaseAddressForCompile(VBNETCompile.BaseAddressedFiles.PKLibrary, _useRandomBaseAddresses, _startingBaseAddress, FullCompile: true, PreferredBaseAddresses: null, MinBaseAddress: MIN_BASE_ADDRESS, MaxBaseAddress: MAX_BASE_ADDRESS, PKLibraryID: ssi.ID);

                    // The returned path is the built assembly, whose file size decides how far the
                    // start moves.
                    string assemblyFilePath = CompileAndSave(script, project, ssi, assemblyBase);
                    UpdateStartingBaseAddress(assemblyFilePath);
                }
            }
        }
        /// <summary>
        /// Library is the first addressed assembly in Compile's order, so in branded fixed-address
        /// mode it starts at the brand's base.
        /// </summary>
        private void CompileLibrary()
        {
            SetMessage(Resources.Strings.GettingLibrary);
            SourceCodeInfo ssi = _sourceCodeHelper.GetLibrarySourceCodeInfo(_sourceCodePath);
            string script, project;
            LoadScriptAndProject(ssi, out script, out project);
            if (script != null && script.Length > 0 && project != null && project.Length > 0)
            {
                SetMessage(Resources.Strings.CompilingLibrary);

                int? assemblyBase = null;
                // Compute the new address before the compile operation.
                assemblyBase = VBNETCompile.GetBaseAddressForCompile(VBNETCompile.BaseAddressedFiles.Library, _useRandomBaseAddresses, _startingBaseAddress, FullCompile: true, PreferredBaseAddresses: null, MinBaseAddress: MIN_BASE_ADDRESS, MaxBaseAddress: MAX_BASE_ADDRESS, PKLibraryID: ssi.ID);

                string assemblyFilePath = CompileAndSave(script, project, ssi, assemblyBase);
                UpdateStartingBaseAddress(assemblyFilePath);
            }
        }
        /// <summary>
        /// WindowGroup creates its temporary folder only when there is source to compile. The file
        /// and folder are removed by the two calls after the compile, not in a finally block.
        /// </summary>
        private void CompileWindowGroup()
        {
            SetMessage(Resources.Strings.GettingWindowGroup);
            SourceCodeInfo ssi = _sourceCodeHelper.GetWindowGroupSourceCodeInfo(_sourceCodePath);
            string sscript, sproject;
            LoadScriptAndProject(ssi, out sscript, out sproject);
            if (sscript != null && sscript.Length > 0 && sproject != null && sproject.Length > 0)
            {
                SetMessage(Resources.Strings.CompilingWindowGroup);

                string injectedLocation = GetInjectedFileLocation();

                if (_options.InjectDBData)
                {
                    WindowGroupDataWrapper wwgdw = new WindowGroupDataWrapper();
                    // Only dimensions are injected for the window group.
                    wwgdw.Dimensions = _configuratorRDA.GetWindowGroupDimensions(ssi.ID);
                    
                    wwgdw.GetBinarySerialization(new PKDataSerializationTag(_translator), injectedLocation);
                }

                CompileAndSave(sscript, sproject, ssi, null, injectedLocation);

                //now cleanup the Injected File and its Temp Folder
                DeleteInjectedFile(injectedLocation);
                DeleteInjectedFolder(Path.GetDirectoryName(injectedLocation));
            }
        }
        /// <summary>
        /// Common is addressed in the same way as Library and PKLibrary, and it takes whatever
        /// start those two left behind.
        /// </summary>
        private void CompileCommon()
        {
            SetMessage(Resources.Strings.GettingCommon);
            SourceCodeInfo ssi = _sourceCodeHelper.GetCommonSourceCodeInfo(_sourceCodePath);
            string script, project;
            LoadScriptAndProject(ssi, out script, out project);

            if (script != null && script.Length > 0 && project != null && project.Length > 0)
            {
                SetMessage(Resources.Strings.CompilingCommon);

                int? assemblyBase = null;

                // Compute the new address before the compile operation.
                assemblyBase = VBNETCompile.GetBaseAddressForCompile(VBNETCompile.BaseAddressedFiles.Common, _useRandomBaseAddresses, _startingBaseAddress, FullCompile: true, PreferredBaseAddresses: null, MinBaseAddress: MIN_BASE_ADDRESS, MaxBaseAddress: MAX_BASE_ADDRESS, PKLibraryID: ssi.ID);

                string assemblyFilePath = CompileAndSave(script, project, ssi, assemblyBase);
                UpdateStartingBaseAddress(assemblyFilePath);
            }
        }
        /// <summary>
        /// Compiles the caller's chosen items without injected data or base addresses. After each
        /// success it reports the produced DLL path and assembly name.
        /// </summary>
        private void CompileIndividualSSIs()
        {
            // Recompile the selected SSIs.
            foreach (SourceCodeInfo ssi in _options.SourceCodeInfoItems)
            {
                // Get Script and Project for SSI.
                string script, project;
                LoadScriptAndProject(ssi, out script, out project);

                if (script != null && script.Length > 0 && project != null && project.Length > 0)
                {
                    SetMessage(string.Format(Resources.Strings.Compiling, ssi.PKDLLType.ToString(), ssi.ID.ToString()));

                    CompileAndSave(script, project, ssi);

                    SetMessage("");
                    SetMessage(string.Format(Resources.Strings.CreatedFile, ssi.DLLPath, ssi.AssemblyName));
                    
                }
            }
        }
        private void ThrowMessageEvent()
        {
            EventArgs eArgs = new EventArgs();
            if (this.CompileMessage != null)
            {
                this.CompileMessage(this, eArgs);
            }
        }
        /// <summary>
        /// Stores the text first and then raises the event, so handlers reading Message see the new
        /// value.
        /// </summary>
        private void SetMessage(string smessage)
        {
            Message = smessage;
            ThrowMessageEvent();
        }

        // Method for updating the starting base address in case of branded PK compilation
        // to avoid conflict in address space.
        private void UpdateStartingBaseAddress(string assemblyFilePath)
        {
            // Called with the path CompileAndSave returned, so that file must exist on disk at
            // this point.
            FileInfo newFileInfo = new FileInfo(assemblyFilePath);

            // The file length is cast to int and passed with the current start to
            // ComputeNextBaseAddress, which returns the next start. This also runs in random mode.
            _startingBaseAddress = VBNETCompile.ComputeNextBaseAddress(_startingBaseAddress, (int)newFileInfo.Length);
        }

        // Wrapper method to compile and save.
        private string CompileAndSave(string code, string project, SourceCodeInfo ssi, int? baseAddress = null, params string[] additionalResources)
        {
            // Detect the PKDLLType for PKLibrary and QFormPlugIn
            // so that a simple or a normal compile can be performed.
            bool bPKLibrary = ssi.PKDLLType == PKDLLTypes.PKLibrary || ssi.PKDLLType == PKDLLTypes.QFormPlugIn;
            // Items of type PKLibrary or QFormPlugIn set the flag given to VBNETCompile, which
            // chooses the kind of compile.
            string sSourceFile = ssi.SourceFilePath;
            // A new compiler is created for every assembly, using the current options' PK version,
            // PDB choice and the Roslyn flag fixed at construction.
            VBNETCompile vbnetCompile = new VBNETCompile(_options.PKVersion, _options.GeneratePDB, _useRoslynCompiler, true);
            // additionalResources carries the injected-file path when a group passes one;
            // otherwise it is empty.
            return vbnetCompile.CompileAndSave(code, project, ssi.AssemblyName, ssi.DLLPath, baseAddress, sSourceFile, bPKLibrary, additionalResources);
        }

        private void DeleteInjectedFile(string location)
        {
            // The existence check lets callers delete unconditionally, even when InjectDBData was
            // off and nothing was written.
            if (File.Exists(location))
            {
                File.Delete(location);
            }
        }
        private void DeleteInjectedFolder(string location)
        {
            if (Directory.Exists(location))
            {
                // Deletes recursively, so anything left in the temporary folder goes with it.
                Directory.Delete(location, true);
            }
        }
        /// <summary>
        /// Each call creates a new GUID-named folder under the temp path. Because the built string
        /// ends in a separator, GetDirectoryName yields that folder itself, which is then created.
        /// The returned file path points to Injected.bin inside it, and callers pass it back
        /// through Path.GetDirectoryName to find the folder to delete.
        /// </summary>
        private string GetInjectedFileLocation()
        {
            //find a unique temp directory
            string injectedLocation = System.IO.Path.GetTempPath() + @"\" + Guid.NewGuid().ToString() + @"\";
            Directory.CreateDirectory(Path.GetDirectoryName(injectedLocation));

            return injectedLocation + @"\" + "Injected.bin";
        }

        private void LoadScriptAndProject(SourceCodeInfo ssi, out string script, out string project)
        {
            // The database is used when the options demand it or as a fallback when the item's
            // source file is missing.
            if (_options.SourceCodeLocation == SourceCodeLocation.FromDB || !ssi.SourceCodeFileExists())
            {
                script = _sourceCodeHelper.GetSourceCodeFromDB(ssi);
                project = _sourceCodeHelper.GetProjectFromDB(ssi);
            }
            else
            {
                script = ssi.GetSourceFromFile();
                project = ssi.GetProjectFromFile();
                // Only the disk path adds the required references and imports; source and project
                // read from the database are used as stored.
                SourceCodeHelper.AddRequiredReferences(ref project);
                script = SourceCodeHelper.AddRequiredImports(script);
            }
        }

        /// <summary>
        /// Static, so every CompileVBNETPK instance shares this one lock for Message.
        /// </summary>
        private static readonly object _lockObject = "Lock";
    }
}
