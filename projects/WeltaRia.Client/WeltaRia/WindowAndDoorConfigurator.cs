using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using ApplicationQuery.Broker;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.DataAccess.Implementation;
using WeltaRia.Assessment.Configurator;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Pricing;
using TormeVex.Preferences;
using TormeVex.RaptorTables;
using TormeVex.Quotation;
using TormeVex.Vendor;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.Pricing;
using WeltaRia.Data;
using WeltaRia.Data.Factory;
using WeltaRia.Data.Metadata;
using WeltaRia.ZALRAZO;
using WeltaRia.ZALRAZO.DefaultEditingControls;
using WeltaRia.DECGraphic;
using WeltaRia.DECGraphic.Steps;
using WeltaRia.Multidialog;
using WeltaRia.ProgrammingPoints;
using WeltaRia.Log;
using WeltaRia.UI;
using ZALDETIA.PartsDataAccess.DataAccess;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.StockUnitDataAccess.DataAccess;
using ZALDETIA.StockUnitDataAccess.Domain.Metadata;
using WeltaRia.UI.Controls;
using ZALDETIA.User;
using ZALDETIA.TraceTool;
using WeltaRia.UI.WinForms.Dialog;
using TormeVex.PerformanceData;
using WeltaRia.WarmStart;
using PerformanceDataAddPerformanceDataStatic = TormeVex.PerformanceData.AddPerformanceDataStatic;
using ConfigurationSessionPerformanceInfo = TormeVex.PerformanceData.ConfigurationSessionPerformanceInfo;
#region Interop Class
namespace WeltaRia
{
	public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, WeltaRia.IConfiguratorNoDomain
	{
        /// <summary>
        /// Returning null gives this remoting object an infinite lease, so a proxy held by the host
        /// never expires while this object is alive in its AppDomain.
        /// </summary>
        public override System.Object InitializeLifetimeService() {
			return null ;
		}
		#region ABTestingFramework

		// ApplicationQuery Broker using to resolve DataAccess reference
		private Net4Cache<ContextQueryResultTree> m_oApplicationContextQueryCache;
		private Net4Cache<QueryFieldValue> m_oApplicationQueryCache;

		// Test code evaluator
		private ABTestCodeCollection m_oEvaluatedCodes;
		private IQueryBroker m_oExternalBroker;
		private ABTestDefinitionCollection m_oTestDefinitions;

		public ABTestCodeCollection GetEvaluatedTestCodes()
		{
			// An empty collection is returned instead of null when no codes have been set.
			return m_oEvaluatedCodes != null ? m_oEvaluatedCodes.Clone() : new ABTestCodeCollection();
		}

		public Byte[] GetSerializedEvaluatedTestCodes()
		{
			return m_oEvaluatedCodes != null ? m_oEvaluatedCodes.GetBinarySerialization() : new ABTestCodeCollection().GetBinarySerialization();
		}

		public void SetABTestDefinitions(ABTestDefinitionCollection definitions)
		{
			m_oTestDefinitions = definitions;
		}

		/// <summary>
		/// Any earlier definitions are replaced by a fresh collection before the bytes are loaded.
		/// </summary>
		public void SetABTestDefinitions(Byte[] definitions)
		{
			m_oTestDefinitions = new ABTestDefinitionCollection();
			m_oTestDefinitions.LoadBinarySerialization(definitions);
		}

		public void SetBroker(IQueryBroker broker)
		{
			m_oExternalBroker = broker;
		}

		/// <summary>
		/// Each call creates new caches and a new caching broker over an IPC client for the given
		/// broker ID. The caches live in fields so that Dispose can release them.
		/// </summary>
		public void SetBroker(System.Guid brokerID)
		{
			// We are leaving the caches as instance variables so that we can release them in Dispose()
			m_oApplicationQueryCache = new Net4Cache<QueryFieldValue>();
			m_oApplicationContextQueryCache = new Net4Cache<ContextQueryResultTree>();

			m_oExternalBroker = new BasicCachingBroker(m_oApplicationQueryCache, m_oApplicationContextQueryCache, new ApplicationQuery.Broker.IPC.QueryBrokerClient(brokerID));
		}

		public void SetEvaluatedABTestCodes(ABTestCodeCollection evaluatedCodes)
		{
			m_oEvaluatedCodes = evaluatedCodes;
		}

		/// <summary>
		/// Any earlier codes are replaced by a fresh collection before the bytes are loaded.
		/// </summary>
		public void SetEvaluatedABTestCodes(Byte[] evaluatedCodes)
		{
			m_oEvaluatedCodes = new ABTestCodeCollection();
			m_oEvaluatedCodes.LoadBinarySerialization(evaluatedCodes);
		}

		/// <summary>
		/// Data access gets an evaluator only when evaluated codes have been supplied. Otherwise no
		/// A/B evaluation is wired in.
		/// </summary>
		private void InitializeABTestFramework(IAppDataAccess dataAccess)
		{
			// Only configure the test code evaluator for data access if we have some evaluated codes
			if (m_oEvaluatedCodes != null)
			{
				ConfiguratorDataBroker broker = new ConfiguratorDataBroker(m_oExternalBroker);

				ABTestEvaluator evaluator = new ABTestEvaluator(m_oEvaluatedCodes, m_oTestDefinitions, broker);

				// Pass an evaluator and broker setup to the data access layer.
				ABTestStateForDataAccess abtestingState = new ABTestStateForDataAccess(broker, evaluator);
				// The state object given here is what data access passes back as evalutatorState
				// to the two callbacks below.
				dataAccess.SetABTestCodeEvaluator(abtestingState, this.IsTestCodeActive, this.IsActionCodeActive);
			}
		}

		/// <summary>
		/// Anything other than the state set up in InitializeABTestFramework, including null, makes
		/// the test code inactive.
		/// </summary>
		private bool IsTestCodeActive(object evalutatorState, IProductDefinition windowset, IProductDefinition window,
			string testCode)
		{
			ABTestStateForDataAccess state = evalutatorState as ABTestStateForDataAccess;
			if (state != null)
			{
				// Update broker context
				state.Broker.UpdateContext(windowset, window);

				return state.Evaluator.IsTestCodeActive(testCode);
			}

			return false;
		}
		
		/// <summary>
		/// Same contract as IsTestCodeActive, but for action codes.
		/// </summary>
		private bool IsActionCodeActive(object evalutatorState, IProductDefinition windowset, IProductDefinition window,
			string actionCode)
		{
			ABTestStateForDataAccess state = evalutatorState as ABTestStateForDataAccess;
			if (state != null)
			{
				// Update broker context
				state.Broker.UpdateContext(windowset, window);

				return state.Evaluator.IsActionCodeActive(actionCode);
			}

			return false;
		}
		#endregion

		protected bool bScreensRequired;
		protected bool bReadOnly;
		private bool bLockMullType;
		private bool bDestoryControlsInDispose;
		protected bool m_bTestMode;
		protected PricingVersions m_ePricingVersion;
		private bool bSpecialOrderUnit;
		private DateTime dtEffectiveDate;
		protected DateTime m_dtMarkupDate;
		private CompiledPKDLLTypes m_eCompiledPKDLLTypes;
		private ConfiguratorTypes m_eConfiguratorType;
		private TelvoTia moClassFactory;
		private PKDataMethods ePKDataMethod = PKDataMethods.Unknown;
		private bool m_bIsDealerQuoteLine;
		protected Log.LogUtility m_oCallerVerboseDebugLog;
		protected clsPreferencesList m_lPreferences;
		private PKDLLInfoByVersionList m_alPKDLLList;
		public Dictionary<int, System.Guid> m_brandConfiguratorVersions;
		protected string m_sToken;
		protected int m_iToken;
		private bool m_NoClientStockUnits;
		private List<int> m_lsBrandIDsUsed;
		protected IAppDataAccess oDA;
		private MultiBrandDataAccess m_dctDataAccess;
		protected ParadigmPerformanceList ppl;
		private int m_iPrevTreeID;
		private int m_iPrevBrandID;
		private TreeNodeDataTypes m_ePrevTreeType;
		private PKDataCache m_oPKDataCache;
		protected System.Collections.Hashtable m_ahPropertyBag;
		private ClientInfo oClientInfo;
		protected clsApplicationConfiguration m_oAppConfigCP;
		private string m_sAppConfigCP;
		private DateTime m_dtLastModifiedDate;
		private bool bRemote;
		private System.Guid currentVer;
		private int versionnum;
		private string operatingPath;
		private System.Guid configuratorID;
		protected int pkversionnum;
		private string sprivatepath;
		protected bool bDebug;
		private AWindowGroup windowgroup;
		protected DiscountInfoList m_AvailableDiscounts;
		protected PromotionList m_AvailablePromotions;
		protected WarrantyList m_lWarrantiesAvailable;
		protected AppliedPromotionList m_AppliedPromotions;
		protected Icon iconAppIcon;
		private bool m_bKeepOverriddenCustomerPricing;
		private bool bKeepOverRidePricing;
		private bool bCalculateDPRatings;
		private Dictionary<string, ConfiguratorInfoByPKVendor> m_oConfiguratorInfoByPKVendor;
		private LocalDataAccessTypes eLocalDataAccessType;
		private bool m_AllowMultiSelect;
		private string sUserXML;
		protected User.clsUser m_oUser;
		protected clsQuotation m_oQuote;
		private clsQuotation m_oPKVendorQuote;
		protected ConfiguratorReturnCode m_iReturnCode;
		protected string m_sReturnCodeSupplement;
		private BrandList m_lBrands;
		protected int m_iCurrentBrandID;
		private List<int> m_lBrandIdsAllowed;
		private QuoteSpecialOrderApprovalChanges m_oForceQuoteSpecialOrderApproval;
		private IStockUnitDataAccess m_oSKUDA;
		private bool m_bKeepLineNumbersOnCopy;
		protected ConfiguratorAppObject m_ConfigAppObject;
		private bool m_bEnableTranslator;
		private bool m_bRunNomenclaturePKTesting;
		private NomenclaturePKTestResultData m_oNomenclaturePKTestData;
		private UserConfigurationChangeManager m_oUserConfigurationChanges;
		private Dictionary<int, int> m_brandPKversions;
		private Dictionary<AWindowset, TransformationMapping> m_dctFinalMappings;
		private IDataAccess m_oTargetDataAccess;

	    /// <summary>
	    /// Storage for the Nomenclature PK Data.
	    /// </summary>
	    public NomenclaturePKTestResultData NomenclaturePKTestData
	    {
	        get
	        {
	            // This yields the field as it is, so it is null until test data has been stored.
	            return m_oNomenclaturePKTestData != null ? m_oNomenclaturePKTestData : null;
	        }
	    }

        /// <summary>
        /// Whether to use RaptorDB's testpk call for Nomenclature PK testing.
        /// By default the legacy dll-based method is used.
        /// </summary>
        public bool UseRaptorDBForTestPK { get; set; }

        /// <summary>
        /// Controls whether or not performance data is recorded.
        /// </summary>
        public bool AllowPerformanceDataToBeWritten
        {
            get
            {
                // Reads as false when there is no app object. The setter is ignored in that case.
                return m_ConfigAppObject != null && m_ConfigAppObject.RecordPerformanceData;
            }
            set
            {
                if (m_ConfigAppObject != null)
                {
                    m_ConfigAppObject.RecordPerformanceData = value;
                }
            }
        }

        /// <summary>
        /// An accurate measure of the total number of operations performed and the average (and the longest) it took for one of these operations to execute.
        /// </summary>
        public ConfigurationSessionPerformanceInfo ConfigurationSessionPerformanceData { get; set; }
        
        /// <summary>
        /// If False, parts cannot be added from the GUI in the DEC.
        /// </summary>
        public bool CanAddParts { get; set; }

	    /// <summary>
	    /// Whether or not to run the Nomenclature PK Test in this session.
	    /// </summary>
	    public bool RunNomenclaturePKTest { get; set; }

		/// <summary>
		/// Serialized list of configuration options
		/// Needed for CPQ
		/// </summary>
		public PreferenceGroupList PreferenceGroupsConfiguration { get; set; }

		/// <summary>
		/// Serialized XML for configuration options
		/// Needed for CCW
		/// </summary>
		public string PreferenceGroupsConfigurationXML { get; set; }

		/// <summary>
		/// Serialized Special Orders Detection Rule Set
		/// Needed for CCW
		/// </summary>
		public string PKConformanceRulesSerialized { get; set; }

		/// <summary>
		/// Assessment configurator
		/// </summary>
		public IAssessmentConfiguratorController AssessmentConfiguratorController { get; set; }
		
		/// <summary>
		/// If true, then the preferences supplied in PreferenceGroupsConfiguration will be placed in to the IPreferences passed in to the loaded PK.
		/// </summary>
		public bool SetPreferencesOnDataAccessObject { get; set; }

		protected int m_iNextMinorLineNumber = 1;
		private byte[] m_btPKDatKey = new byte[32];
        private String spkpath = "";

		public WindowAndDoorConfigurator()
		{
			dtEffectiveDate = DateTime.MinValue;
			m_dtMarkupDate = DateTime.MinValue;
			m_eCompiledPKDLLTypes = CompiledPKDLLTypes.None;

			m_lBrands = null;

			// m_oUser is still null here. The app object receives the user later, when UserObj is
			// set.
			m_ConfigAppObject = new ConfiguratorAppObject(GetApplicationPath(), null, m_oUser);

			ConfigurationSessionPerformanceData = new ConfigurationSessionPerformanceInfo();

		    CentralizedProductFilterRulesNoDomain = null;

            SetPreferencesOnDataAccessObject = true;

		    // Defaults are fraction for both backend and display, with a tolerance of one
		    // sixty-fourth. The measurement-type setters below overwrite these members one at a
		    // time.
		    NumericDisplayParameters = new NumericDisplayParameters(ManufacturerMeasurementTypes.Fraction, ManufacturerMeasurementTypes.Fraction,
		        CommonLibrary.UserPreferences.GetTolerance(MeasurementTypesFractionTolerance.SixtyFourth));
		}

        public Log.LogUtility CallerVerboseDebugLog {
			get { return m_oCallerVerboseDebugLog; }
			set { m_oCallerVerboseDebugLog = value; }
		}

        public WarrantyList WarrantiesAvailable {
			get { return m_lWarrantiesAvailable; }
			set { m_lWarrantiesAvailable = value; }
		}
		
        public string WarrantiesAvailableSerialized {
			get {
				return m_lWarrantiesAvailable != null ? m_lWarrantiesAvailable.GetSerialization() : null;
			}
			set {
				m_lWarrantiesAvailable = new WarrantyList();
				m_lWarrantiesAvailable.LoadSerialization(value);
			}
		}

        public Object PKDataCache {
			set {
				if (value != null) {
					// A value that is not a PKDataCache throws InvalidCastException. Null clears
					// the cache.
					m_oPKDataCache = (PKDataCache)value;
				}
				else {
					m_oPKDataCache = null;
				}
			}
		}

		public bool RunningCacheGeneration { get; set; }

		/// <summary>
		/// This should be set via the property ApplicationObjectSerialized, and not this. 
		/// </summary>
		public ApplicationObject.clsApplicationObject ApplicationObject
		{
			protected get;
			set;
		}

		public string ApplicationObjectSerialized
		{
			protected get;
			set;
		}

	    public AProgrammingPoints ProgrammingPoints
	    {
	        protected get;
	        set;
	    }

        public Object GetPKDataCache(String pkCacheMRUInformationFilePath)
		{
			// Limited caching is allowed here, and no exclusions are applied.
			return this.GeneratePKCache(null, pkCacheMRUInformationFilePath, true);
		}

		public Object GetPKDataCacheWithSpecifiedCacheExclusions(List<PKDLLTypes> PKCacheExclusions, String pkCacheMRUInformationFilePath, Boolean allowLimitedCache)
		{
			return this.GeneratePKCache(PKCacheExclusions, pkCacheMRUInformationFilePath, allowLimitedCache);
		}
        /// <summary>
        /// Screen preloading and warm start are independent steps. Errors from each are collected
        /// so that a failed screen preload does not stop the warm start. They are raised together
        /// at the end.
        /// </summary>
        public void RunForLoadInitializationForNonPKCacheData(InitializationForNonPKCacheDataParms param)
        {
            List<Exception> colErrors = new List<Exception>();
            // Screens are preloaded only for the Unknown and CCW contexts. Other contexts go
            // straight to warm start.
            if (WebContext == WebConfiguratorContext.Unknown || WebContext == WebConfiguratorContext.CCW)
            {
                try
                {
                    if (UseStepConfigurator())
                    {
                        this.PreloadStepConfiguratorForm();
                    }
                    else if (this.UseUXConfigurator())
                    {
                        this.PreloadCombinedProductSelectionFormAndDEC();
                    }
                    else
                    {

                        var productSelectionForm = new WeltaRia.UI.ProductSelectionForm();
                        var _windowgroup = (AWindowGroup)this.GetWindowGroup();

                        IDecInterface oDECTemp = CreateDec(null, _windowgroup, false, false, SpecialOrderStatus.None, false, false, true);

                        if (oDECTemp != null)
                        {
                            // The cast fails if the DEC is not a Form. Showing it minimized, at
                            // zero size, off the left edge and out of the taskbar creates its
                            // window and controls without anything visible. It is then disposed at
                            // once.
                            Form f = (Form)oDECTemp;
                            f.StartPosition = FormStartPosition.Manual;
                            f.Left = -10;
                            f.ShowInTaskbar = false;
                            f.Size = new System.Drawing.Size(0, 0);
                            f.WindowState = FormWindowState.Minimized;
                            f.Show();
                            f.Dispose();
                        }
                    }
                }
                catch (System.Threading.ThreadAbortException)
                {
                    //Cool - we asked it to stop so no worries
                    throw;
                }
                catch (Exception e)
                {
                    colErrors.Add(e);
                }
            }
            
            try
            {
                // A null param fails here inside the try, so it is reported as a collected error
                // rather than escaping on its own.
                if (!string.IsNullOrWhiteSpace(param.PreloadConfiguration))
                {
                    this.ProcessWarmStart(param.PreloadConfiguration, param.CancelToken);
                }
            }
            catch (System.Threading.ThreadAbortException)
            {
                //Cool - we asked it to stop so no worries
                throw;
            }
            catch (Exception e)
            {
                colErrors.Add(e);
            }

            if (colErrors.Count > 0)
            {
                // Each error's full ToString, including its stack trace, goes on its own line. The
                // collected exceptions are not attached as inner exceptions.
                throw new Exception("One or more errors has occurred while processing pre-load actions " + Environment.NewLine + String.Join(Environment.NewLine, colErrors.Select(i => i.ToString()).ToArray()));
            }
        }

        private void ProcessWarmStart(String serializedString, CancellationToken? cancelToken)
        {
            // The configuration and logger are built before the skip checks, so the reason for
            // skipping is still logged.
            var configuration = new WarmStartConfiguration(serializedString, m_lBrands);
            using (var logger = WarmStart.Logging.WarmStartCreateLogger.Create(configuration))
            {
                //VSA does nothing
                if (m_eCompiledPKDLLTypes == CompiledPKDLLTypes.None)
                {
                    logger.Warning("Skipping warm start processing due to VSA PK.", "Main");
                    return;
                }

                //If its not a number or a guid - we are in some kinda of test mode
                if (this.pkversionnum <= 0)
                {
                    logger.Warning("Skipping warm start processing due to test PK.", "Main");
                    return;
                }

                //Make a cancel token
                var cancel = new WarmStartCancelWrapper(cancelToken, logger);
                // Cancellation is checked once here, before any work. Later checks are left to
                // WarmStartProcessing through the wrapper.
                if (cancel.IsCancellationRequested)
                {
                    return;
                }

                //Create a timer for use to see how fast we are
                using (var timer = new WarmStartTimer(logger, TraceLevel.Info, (time) => logger.Information(String.Format("Took {0} MS to process", time), "Main")))
                {
                    logger.Information("-==Start==-", "Main");
                    System.Guid? machine = null;
                    if (this.UserObjNoDomain != null)
                    {
                        machine = this.UserObjNoDomain.MachineID;
                        logger.Information(String.Format("MachineID is {0}", machine.Value), "Main");
                    }
                    WarmStartProcessing procesigng = new WarmStart.WarmStartProcessing(configuration, machine, logger, this.m_dctDataAccess, this.GetConfiguratorVersion(), this.m_oAppConfigCP, cancel);
                    var result = procesigng.Run(this.spkpath, this.m_alPKDLLList);
                    // Performance records are written only when recording is enabled and a static
                    // sink has been installed. The operation-totals record is added only when the
                    // run reported any warnings or errors. The timed record is written on every
                    // recorded run.
                    if (this.m_ConfigAppObject != null && this.m_ConfigAppObject.RecordPerformanceData && PerformanceDataAddPerformanceDataStatic.AddPerformanceDataObject != null)
                    {
                        if (result.Warnings > 0 || result.Errors > 0)
                        {
                            PerformanceDataAddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(OperationType.WarmStartPerformed, true, TormeVex.ConfiguratorTypes.Standard, 1, true);
                        }

                        PerformanceDataAddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(timer.Start, DateTime.Now, TimedInfoOperation.ProcessWarmStartTimer, true, TormeVex.ConfiguratorTypes.Standard, String.Empty, m_ConfigAppObject.ConfiguratorSessionID, true);
                    }
                    logger.Information("-==End==-", "Main");
                }
            }
        }

        private void PreloadCombinedProductSelectionFormAndDEC()
        {
            // The form is only constructed and disposed, never shown.
            using (var productSelectionForm = new CombinedProductSelectionAndDEC()) { }
            // This uses the current user and brand list, so UserObj and the brands should already
            // be set when this runs.
            UXConfiguratorControl.EnsureStyleDictionaryBuilt(true, UserObjNoDomain, m_lBrands);
        }

        private void PreloadStepConfiguratorForm()
        {
            using (StepsConfiguratorWindow form = new StepsConfiguratorWindow()) { }
        }

	    /// <summary>
	    /// The argument must be a PKDataCache. Any other type fails the cast, and null fails at
	    /// BrandCache. oDA must already be set, since its configuration decides whether anything
	    /// runs.
	    /// </summary>
	    public void RunFirstLoadInitialization(Object PKDataCache)
		{
			// JIT Imagery DLL Code
			// Run when the value is true.
			PKDataCache pkd = ((PKDataCache)PKDataCache);
			if (oDA.ParadigmPlusAppConfig.CheckPKLibrariesForPKCachingJIT == true)
			{
				// The PKCache has a structure of data access as the first key, brand id second, so we need
				// to get to the information related by brand id.....
				foreach (PKCachedData pkcd in pkd.BrandCache.Values)
				{
					//Load into a temporary container the PKLibrary dictionary containing assemblies.
					Dictionary<String, Assembly> PKLibraryCache = new Dictionary<String, Assembly>();
					foreach (int x in pkcd.PKLibraryCacheClass.Keys)
					{
						// Keys are the integer keys turned into strings. Being unique as ints,
						// they cannot collide on Add. Only the assemblies are used later.
						PKLibraryCache.Add(x.ToString(), (pkcd.PKLibraryCacheClass[x]).Assembly);
					}

                    //Load the JIT instructions in PKAssemblyCache
					RunFirstLoadInitializationPrivate(PKLibraryCache);

				}
			}
		}

        /// <summary>
        /// JIT Code - prepares the methods and constructors marked for JIT in PK caching so that they are compiled ahead of use.
        /// </summary>
        /// <param name="PKLibraryCache">The PK library assemblies to prepare.</param>
        private void RunFirstLoadInitializationPrivate(System.Collections.Generic.Dictionary<String,Assembly> PKLibraryCache)
        {

			if (PKLibraryCache != null) //make sure the PKLibrary has a valid collection.
			{
				foreach (var assembly in PKLibraryCache.Values)
				{
					if (assembly != null) //Make sure there are some library's to check in the dictionary.
					{

						// Iterate over all the types in the assembly to find the method(s) with the attribute
						// that allows just in time compiling.
						foreach (Type type in assembly.GetTypes())
						{
							foreach (MethodInfo mi in type.GetMethods(BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance))
							{
								// With inherit false, the attribute must be declared on the member
								// itself.
								object[] atts = mi.GetCustomAttributes(typeof(JitInPKCachingAttribute), false);
								if (atts != null && atts.Length > 0) //means it had the attribute, so do the magic to make this function go faster.:
								{
									// PrepareMethod compiles the method to native code now, so its
									// first call does not pay the JIT cost.
									RuntimeHelpers.PrepareMethod(mi.MethodHandle); //prepare it to be native
								}
							}

							foreach (ConstructorInfo ci in type.GetConstructors(BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance))
							{
								object[] atts = ci.GetCustomAttributes(typeof(JitInPKCachingAttribute), false);
								if (atts != null && atts.Length > 0) //means it had the attribute, so do the magic to make this function go faster.:
								{
									RuntimeHelpers.PrepareMethod(ci.MethodHandle); //prepare it to be native
								}
							}
						}
					}
				}
			}
        }


		public DateTime LastModified { set { m_dtLastModifiedDate = value; } }

		public PKDataMethods PKDataMethod { set { ePKDataMethod = value; } }

        public System.Guid CurrentVersion {
			get { return currentVer; }
			set { currentVer = value; }
		}

        public bool DebugMode {
			get { return bDebug; }
			set { bDebug = value; }
		}

		public bool CalculateDPRatings { set { bCalculateDPRatings = value; } }

		public int CompiledPKDLLType
		{
			// The int is cast without a range check, so undefined values are stored as they are.
			set { m_eCompiledPKDLLTypes = (CompiledPKDLLTypes)value; }
		}

		public Icon AppIcon
		{
			// Null is ignored, and the previous icon is kept.
			set { if (value != null) { iconAppIcon = value; } }
		}

		public string AppIconImage
		{
			set {
				// The value must be valid base64. Null or malformed input throws before the icon
				// is replaced.
				MemoryStream ms = new MemoryStream(System.Convert.FromBase64String(value));
				iconAppIcon = new Icon(ms);
			}
		}

        public String PrivatePath {
			get { return sprivatepath; }
			set { sprivatepath = value; }
		}

        public bool RemoveConfiguratorDirectoryFromPrivateBinPaths { get; set; }

        public bool ScreensRequired {
			set { bScreensRequired = value; }
		}

        public bool ReadOnly {
			get { return bReadOnly; }
			set { bReadOnly = value; }
		}

		public bool LockMullType { set { bLockMullType = value; } }

        public bool KeepOverRidePricing {
			get { return bKeepOverRidePricing; }
			set { bKeepOverRidePricing = value; }
		}

        public bool KeepOverriddenCustomerPricing
		{
			get { return m_bKeepOverriddenCustomerPricing; }
			set { m_bKeepOverriddenCustomerPricing = value; }
		}

		public int ManufacturerMeasurementType
		{
            // The int is cast to the enum without a range check.
            set { NumericDisplayParameters.BackendMeasurementType = (ManufacturerMeasurementTypes) value; }
		}

		public int UserMeasurementType
		{
            set { NumericDisplayParameters.DisplayMeasurementType = (ManufacturerMeasurementTypes) value; }
		}

		public int FractionTolerance
		{
		    set {  }
		}

        public Int32 PKVersionNumber {
			get { return pkversionnum; }
			set { pkversionnum = value; }
		}

		/// <summary>
		/// Determines how to get the data for the configurator. The standard methods are always a last resort and the configurator will only revert to the standard method if the access type requested is not available (which they always should be.)
		/// </summary>
		public LocalDataAccessTypes LocalDataAccessType
		{
			get { return eLocalDataAccessType; }
			set { eLocalDataAccessType = value; }
		}


		public Int32 CurrentVersionNumber {
			get { return versionnum; }
			set { versionnum = value; }
		}

		/// <summary>
		/// This returns the same field as PKVersionNumber. Assignments to it are discarded.
		/// </summary>
		public Int32 LatestVersionNumber {
			get { return pkversionnum; }
			set { }
		}

        public String UserXML {
			get { return sUserXML; }
			set { sUserXML = value; }
		}

		public String UserObj
		{
			get	{
				return m_oUser != null ? m_oUser.GetSerialization() : null;
			}
			set	{
				// Null or empty input leaves the current user in place. Otherwise the user is
				// replaced and passed on to the app object.
				if (value != null && value.Length > 0) {
					m_oUser = new User.clsUser();
					m_oUser.LoadSerialization(value);
					m_ConfigAppObject.User = m_oUser;
				}
			}
		}

        public Guid ConfiguratorID {
			get { return configuratorID; }
			set { configuratorID = value; }
		}

        public bool DestoryControlsInDispose {
			get { return bDestoryControlsInDispose; }
			set { bDestoryControlsInDispose = value; }
		}
		
		public String ClientInfo
		{
			get	{
				// Returns an empty string, not null, when no client info is set.
				return oClientInfo != null ? oClientInfo.GetSerialization() : String.Empty;
			}
			set	{
				// Every assignment replaces the client info with a newly loaded instance.
				oClientInfo = new ClientInfo();
				oClientInfo.LoadSerialization(value);
			}
		}

        public String AppConfig {
			set { m_sAppConfigCP = value; }
		}

        public bool SpecialOrderUnit {
			get { return bSpecialOrderUnit; }
			set { bSpecialOrderUnit = value; }
		}

        public Int32 GetLatestVersionNumberWithoutInitialize() {
			return LatestVersionNumber;
		}

		public String AvailablePromotions {
			// The list is created only by the setter, so this must be set before it is read.
			get { return m_AvailablePromotions.GetSerialization(); }
			set	{
				// Null or empty input gives an empty list, not null.
				m_AvailablePromotions = new PromotionList();
				if (value != null && value.Length > 0) {
					m_AvailablePromotions.LoadSerialization(value);
				}
			}
		}

		public String AvailableDiscounts {
			// The list is created only by the setter, so this must be set before it is read.
			get { return m_AvailableDiscounts.GetSerialization(); }
			set	{
				m_AvailableDiscounts = new DiscountInfoList();
				if (value != null && value.Length > 0) {
					m_AvailableDiscounts.LoadSerialization(value);
				}
			}
		}

		public void SetPKVendorConfiguratorData(String vendorBackendName, String PKVendorConfiguratorData)
		{
            ConfiguratorInfoByPKVendor PKVendorConfiguratorInfo = null;
            // Null or empty data passes null info. For the parent vendor that leaves applied
            // promotions unchanged. For a named vendor it stores a null entry.
            if (!string.IsNullOrEmpty(PKVendorConfiguratorData))
            {
                PKVendorConfiguratorInfo = new ConfiguratorInfoByPKVendor();
                PKVendorConfiguratorInfo.LoadSerialization(PKVendorConfiguratorData);
            }
            this.SetPKVendorConfiguratorDataNoDomain(vendorBackendName, PKVendorConfiguratorInfo);
		}

        /// <summary>
        /// Establishes the configurator info for each pk vendor. Usually called internally with Configurator, but can be called externally
        /// by Conformance.
        /// </summary>
        /// <param name="vendorBackendName">The backend name of the PK vendor</param>
        /// <param name="PKVendorConfiguratorInfo">The configurator info for the PK vendor</param>
        public void SetPKVendorConfiguratorDataNoDomain(string vendorBackendName, ConfiguratorInfoByPKVendor PKVendorConfiguratorInfo)
        {
            //If we don't have a PK vendor, simply save the configurator info for the parent vendor.
            if (vendorBackendName == null)
            {
                if (PKVendorConfiguratorInfo != null)
                {
                    //  This property can't just be set directly because the variable must be created to get
                    //  the promotions saved in Configurator's variable because other classes can get to Configurator's
                    //  variable directly by using the variable.
                    this.m_AppliedPromotions = PKVendorConfiguratorInfo.AppliedPromotions;
                }
            }
            else
            {
                if (this.m_oConfiguratorInfoByPKVendor == null)
                {
                    // Names are compared case-insensitively under the invariant culture, so names
                    // that differ only in case count as the same vendor.
                    this.m_oConfiguratorInfoByPKVendor = new Dictionary<string, ConfiguratorInfoByPKVendor>(StringComparer.InvariantCultureIgnoreCase);
                }

                // Repeating a name throws, so each vendor can be registered only once per
                // configurator instance, even with null info.
                if (this.m_oConfiguratorInfoByPKVendor.ContainsKey(vendorBackendName))
                {
                    throw new Exception("Two PK vendors have the same backend name. The backend names must be unique.");
                }

                this.m_oConfiguratorInfoByPKVendor.Add(vendorBackendName, PKVendorConfiguratorInfo);
            }
        }

        public clsQuotation Quote { 
            get { return null; }
            set { }
        }


		public Int32 ConfiguratorType
		{
			set { m_eConfiguratorType = (ConfiguratorTypes)value; }
		}

		/// <summary>
		/// The configurator type for the configurator CONTAINING this configurator.
		/// </summary>
		public ConfiguratorTypes? ParentConfiguratorType {get;set;}
 
		/// <summary>
		/// Dispose order matters: oDA is disposed first, and the brand loop then skips it by
		/// reference so the same data access is not disposed twice.
		/// </summary>
		public void Dispose()
		{
            if (m_oPKDataCache != null)
            {
                m_oPKDataCache.ClearClassVariables();
            }

			if (m_ahPropertyBag != null) { m_ahPropertyBag.Clear(); }

			if (oDA != null) { oDA.Dispose(); }

			// Dispose other PK objects. We want to skip oDA since it was already disposed.
			if (m_dctDataAccess != null)
			{
				// m_dctDataAccess may hold oDA as one of its values, which is why the reference
				// check below is needed.
				foreach (IAppDataAccess dctDataAccess in m_dctDataAccess.All.Values)
				{
					if (dctDataAccess != oDA)
					{
						dctDataAccess.Dispose();
					}
				}
			}

			// Dispose the classfactory
			if (moClassFactory != null)
			{
				// Dispose of the classfactory connections
				moClassFactory.Dispose();
				moClassFactory = null;
			}

			if (windowgroup != null) { windowgroup.Dispose(); windowgroup = null; }
			if (m_ConfigAppObject != null) { m_ConfigAppObject.Dispose(); }

		    // Form controls are torn down only when the caller asked for it through
		    // DestoryControlsInDispose.
		    if (bDestoryControlsInDispose) { this.ThisDocument_Close(); }

			// since we are leaving the caches as instance variables, make sure to release them here.
			if (m_oApplicationQueryCache != null)
			{
				m_oApplicationQueryCache.Dispose();
				m_oApplicationContextQueryCache.Dispose();

				m_oApplicationQueryCache = null;
				m_oApplicationContextQueryCache = null;
			}
		}
		
		public bool RemoteMode
		{
			set { bRemote = value; }
		}

        public void Initialize(String preferences) {
			// Null or empty preferences leave the list as the constructor built it.
			clsPreferencesList oPreferences = new clsPreferencesList(true);
			if (preferences != null && preferences.Length > 0) { oPreferences.LoadSerialization(preferences); }

            InitializeNoDomainParams initializeNoDomainParams = new InitializeNoDomainParams();
            initializeNoDomainParams.PreferencesList = oPreferences;
            this.InitializeNoDomain(initializeNoDomainParams);
        }
    }
}
#endregion // End Interop Class
