/*
 * Gathers the parts configurator's settings from XML into one object. The constructor reads a
 * fixed debug file or decrypts the operating folder's config files. Initialize then restores
 * defaults and walks every element, letting each recognised attribute set a field. Four terminal
 * services values are copied from the application configuration when one is given, and outside the
 * debug path a localized configuration is walked last, on top of everything. Because every element
 * is visited, a later attribute with a repeated name overwrites an earlier one.
 */
using System;
using System.Xml;
using System.IO;
namespace ZALDETIA.PartsConfigurator
{
	public class PartsAppConfig
	{
		/// <summary>
		/// Stays null unless an attribute supplies a connection string under either accepted
		/// spelling.
		/// </summary>
		private string m_sConnectionString = null;
		private bool m_AddPriceAsModifier = false;
		private bool m_RecalculateDiscounts = false;
		private string m_sDiscountName = null;
		private bool m_HidePrice = false;
        private CutLengthPriceDisplayOption m_CutPriceOpt = CutLengthPriceDisplayOption.Formula;
		private bool m_UseTokenFiltering = false;
		/// <summary>
		/// Initialised from USERPROFILE, which is null when that variable is absent; a non-empty
		/// TerminalServerDatabaseDirectory attribute or the application configuration replaces it.
		/// </summary>
		private string m_sTerminalServerDatabaseDirectory =  System.Environment.GetEnvironmentVariable("USERPROFILE");
		private bool bUseSharedAppFolderForTerminalServices = false;
        /// <summary>
        /// Starts at the enum's zero value; GetPathToUnbrandedPartsDatabase tests the
        /// OperatingFolder flag against it.
        /// </summary>
        private TormeVex.SharedDatabasesForTerminalServices m_eSharedDatabasesForTerminalServices = 0;
        private int m_iTerminalServicesSharedPKDatabaseMinimumPKVersion = -1;
        private bool m_BucketDiscounting = false;
        private PartConfiguratorBehaviorType m_PartConfiguratorBehaviorType = PartConfiguratorBehaviorType.Parts;
        private string m_sStockUnitDXFSharedDirectory = "";
        private string m_sStockUnitPPXSharedDirectory = "";
        private bool m_bReturnAllBrandsIfNoneSpecifiedInSecurity = true;
        private bool m_bRemovePartsBrowser = false;
        private bool m_bEnableBrands = false;
        private string m_sParadigmPlusDatabaseConnectionString = "";
        private string m_sInventoryConnectionString = "";
        private bool m_bPartsLineAllowInstallableFlag = false;
        /// <summary>
        /// Used when no PartsLineInstallableFlagName attribute is given; SetDefaults does not reset
        /// it.
        /// </summary>
        private string m_sPartsLineInstallableFlagName = "Installable";
        private bool m_bPartsLineAllowLaborCharge = false;
        private bool m_bShowCustomerPricing = false;
        private string m_sCustomerPricingFieldName = string.Empty;
        /// <summary>
        /// The starting bounds of 0 and 999999 hold only while the attributes are absent; an
        /// unparsable attribute sets that bound to 0.
        /// </summary>
        private float m_fCustomerPricingMinValue = 0;
        private float m_fCustomerPricingMaxValue = 999999;
        private string m_sInvalidCustomerPriceMessage = string.Empty;
        /// <summary>
        /// Set only from their attributes in ProcessNode; both start false, and SetDefaults leaves
        /// them alone.
        /// </summary>
        private bool _alwaysUsePartSelector;
        private bool _enableFractionalQuantityParts;

        /// <summary>
        /// The DirectoryInfo for partsOperatingPath is built on both paths but used only when
        /// useProjectsFolder is false. The order matters: XML values come first, then the four
        /// values from brabeRenAppConfig, then the localized settings, each overriding the ones
        /// before it.
        /// </summary>
        public PartsAppConfig(bool useProjectsFolder, string partsOperatingPath, ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration brabeRenAppConfig)
		{
		
			string sConfigXML;
            DirectoryInfo di = new DirectoryInfo(partsOperatingPath);
            if (useProjectsFolder)
            {
                sConfigXML = File.ReadAllText(TormeVex.Constants.GeneralConstants.DEBUGProjectsDirectory + "Zaldetia\\Configurators\\Parts\\Configurator\\Configurator\\configurator.config");
            }
            else
            {
                TormeVex.Security.Encryption Encryption = new TormeVex.Security.Encryption();
                System.IO.FileInfo[] ConfigFilesEnc = di.GetFiles("*.config.enc");
                System.IO.FileInfo[] ConfigFiles = di.GetFiles("*.config");
                // The ordered encrypted files and the ordered plain files are passed to
                // DecryptAndUpdateIP, and the returned text is parsed as the configuration XML.
                sConfigXML = Encryption.DecryptAndUpdateIP(TormeVex.Security.Encryption.GetOrderedConfigFiles(ConfigFilesEnc, "configurator", ".config.enc"), TormeVex.Security.Encryption.GetOrderedConfigFiles(ConfigFiles, "configuratorIP", ".config"));
            }
			// Runs before the application configuration is applied, so the terminal services
			// values from brabeRenAppConfig replace any given in the XML.
			Initialize(sConfigXML);
            if(brabeRenAppConfig != null)
            {
                this.SharedDatabasesForTerminalServices = brabeRenAppConfig.SharedDatabasesForTerminalServices;
                this.TerminalServicesSharedPKDatabaseMinimumPKVersion = brabeRenAppConfig.TerminalServicesSharedPKDatabaseMinimumPKVersion;
                // The setter stores the directory unchanged; the USERNAME suffix and trailing
                // backslash trimming in ProcessNode do not apply to it.
                this.TerminalServerDatabaseDirectory = brabeRenAppConfig.TerminalServerDatabaseDirectory;
                this.UseSharedAppFolderForTerminalServices = brabeRenAppConfig.UseSharedAppFolderForTerminalServices;
            }


            if (!useProjectsFolder)
            {
                // This is done after the main config in case it needs to override the above properties
                LoadLocalizedConfiguration(di);
            }
		}

		/// <summary>
		/// An empty string keeps the defaults without parsing; any other text must be well-formed
		/// XML, because LoadXml throws otherwise.
		/// </summary>
		private void Initialize(string ConfigXML)
		{
			this.SetDefaults();
			if(ConfigXML.Length != 0)
			{
				XmlDocument doc = new XmlDocument();
				doc.LoadXml(ConfigXML);
				this.ProcessTree(doc.DocumentElement);				
			}
		}

		/// <summary>
		/// Resets most fields and sets NonStockPartType, UseProductGroupDates and
		/// HidePriceInPartSelectorGrid. It does not touch the parts-line, customer pricing,
		/// UsePartFiltering, AllowClientSelection, MasterClientName, AlwaysUsePartSelector or
		/// EnableFractionalQuantityParts values.
		/// </summary>
		private void SetDefaults()
		{
			this.m_sConnectionString = null;
			this.m_AddPriceAsModifier = false;
			this.m_RecalculateDiscounts = false;
			this.m_sDiscountName = null;
			this.m_HidePrice = false;
            this.m_CutPriceOpt = CutLengthPriceDisplayOption.Formula;
			this.m_UseTokenFiltering = false;
            // On a terminal services machine, this should default to the user's profile created on the terminal services machine and not on the client
			this.m_sTerminalServerDatabaseDirectory =  System.Environment.GetEnvironmentVariable("USERPROFILE");
            this.bUseSharedAppFolderForTerminalServices = false;
			this.m_eSharedDatabasesForTerminalServices = 0;
			this.m_iTerminalServicesSharedPKDatabaseMinimumPKVersion = -1;
            this.m_BucketDiscounting = false;
            this.m_PartConfiguratorBehaviorType = PartConfiguratorBehaviorType.Parts;
            this.m_sStockUnitDXFSharedDirectory = "";
            this.m_sStockUnitPPXSharedDirectory = "";
            this.m_bReturnAllBrandsIfNoneSpecifiedInSecurity = true;
            this.m_bRemovePartsBrowser = false;
            this.m_bEnableBrands = false;
            this.m_sParadigmPlusDatabaseConnectionString = "";
            this.m_sInventoryConnectionString = "";
            this.NonStockPartType = "NON STOCK";
            this.UseProductGroupDates = false;
            this.HidePriceInPartSelectorGrid = false;
        }

		/// <summary>
		/// Walks the tree depth first, processing each node before its children and siblings in
		/// document order, so a deeper or later attribute with a repeated name wins.
		/// </summary>
		private void ProcessTree(XmlNode node)
		{
			if(node != null)
			{
				this.ProcessNode(node);
			}
			if(node.HasChildNodes)
			{
				node =  node.FirstChild;
				while(node != null)
				{
					this.ProcessTree(node);
					node = node.NextSibling;
				}
			}
		}

		/// <summary>
		/// Only element nodes are read; attribute names match case-sensitively, and unknown names
		/// are ignored. Attributes read with bool.Parse, Boolean.Parse or Enum.Parse throw on text
		/// they cannot parse, while those read with TryParse fall back to false or 0 without an
		/// error.
		/// </summary>
		private void ProcessNode(XmlNode node)
		{
			if(XmlNodeType.Element == node.NodeType)
			{
				foreach (XmlAttribute attribute in node.Attributes)
				{
					switch(attribute.Name)
					{
						// Both spellings write the same field, which SqlSeverConnectionString
						// returns.
						case "SqlSeverConnectionString":
						case "SqlServerConnectionString":
							this.m_sConnectionString = attribute.Value;
							break;
						case "AddPriceAsModifier":
							this.m_AddPriceAsModifier = bool.Parse(attribute.Value);
							break;
						case "RecalculateDiscounts":
							this.m_RecalculateDiscounts = bool.Parse(attribute.Value);
							break;
						case "DiscountName":
							this.m_sDiscountName = attribute.Value;
							break;
						case "BucketDiscounting":
							this.m_BucketDiscounting = bool.Parse(attribute.Value);
							break;
						case "HidePrice":
							this.m_HidePrice = bool.Parse(attribute.Value);
							break;
						case "CutLengthPriceDisplay":
                            // Enum.Parse matches member names case-sensitively, also accepts
                            // numeric text, and throws when the text matches neither.
                            this.m_CutPriceOpt = (CutLengthPriceDisplayOption)Enum.Parse(typeof(CutLengthPriceDisplayOption), attribute.Value);
							break;
						case "UseTokenFiltering":
							this.m_UseTokenFiltering = bool.Parse(attribute.Value);
							break;
						case "TerminalServerDatabaseDirectory":
                            if (attribute.Value.Length > 0)
                            {
                                // Initialize to the directory value in the configuration file.
                                this.m_sTerminalServerDatabaseDirectory = attribute.Value;
                                // If %USERNAME% is set, use it to form the user subfolder path to which the user has read/write permission
                                String sUname = System.Environment.GetEnvironmentVariable("USERNAME");
                                if(sUname != null && sUname.Length >0)
                                    this.m_sTerminalServerDatabaseDirectory = System.IO.Path.Combine(this.m_sTerminalServerDatabaseDirectory, sUname);

                                if (this.m_sTerminalServerDatabaseDirectory.EndsWith("\\"))
                                    this.m_sTerminalServerDatabaseDirectory = this.m_sTerminalServerDatabaseDirectory.Substring(0, this.m_sTerminalServerDatabaseDirectory.LastIndexOf("\\"));
                            }
							break;
						case "UseSharedAppFolderForTerminalServices":
						{
							bUseSharedAppFolderForTerminalServices = bool.Parse(attribute.Value);
							break;
						}
						//For the Part Browser functionality
						case "ConfiguratorType":
							// The comparison uses the trimmed, upper-cased text, so stockunit and
							// StockUnit both select StockUnit; any other text, empty included,
							// selects Parts.
							if(attribute.Value.Trim().ToUpper()  == "STOCKUNIT")
								this.m_PartConfiguratorBehaviorType = PartConfiguratorBehaviorType.StockUnit;
							else
								this.m_PartConfiguratorBehaviorType = PartConfiguratorBehaviorType.Parts;
							break;
						case "StockUnitDXFSharedDirectory":
							this.m_sStockUnitDXFSharedDirectory = attribute.Value;
							break;
						case "StockUnitPPXSharedDirectory":
							this.m_sStockUnitPPXSharedDirectory = attribute.Value;
							break;
						case "ReturnAllBrandsIfNoneSpecifiedInSecurity":
							this.m_bReturnAllBrandsIfNoneSpecifiedInSecurity = bool.Parse(attribute.Value);
							break;
						case "RemovePartsBrowser":
							this.m_bRemovePartsBrowser = bool.Parse(attribute.Value);
							break;
						case "EnableBrands":
                            // TryParse writes false into the field when the text is not a Boolean,
                            // overwriting any earlier true.
                            bool.TryParse(attribute.Value, out m_bEnableBrands);
							break;

                        case "ParadigmPlusConnectionString":
                            this.m_sParadigmPlusDatabaseConnectionString = attribute.Value;
                            break;
                        case "InventoryConnectionString":
                            this.m_sInventoryConnectionString = attribute.Value;
                            break;
                        case "PartsLineAllowInstallableFlag":
                            bool.TryParse(attribute.Value, out m_bPartsLineAllowInstallableFlag);
                            break;
                        case "PartsLineInstallableFlagName":
                            this.m_sPartsLineInstallableFlagName = attribute.Value;
                            break;
                        case "PartsLineAllowLaborCharge":
                            bool.TryParse(attribute.Value, out m_bPartsLineAllowLaborCharge);
                            break;
                        case "ShowCustomerPricing":
                            bool.TryParse(attribute.Value, out m_bShowCustomerPricing);
                            break;
                        case "CustomerPricingFieldName":
                            this.m_sCustomerPricingFieldName = attribute.Value;
                            break;
                        case "CustomerPricingMinValue":
                            // Uses invariant culture with thousands separators, so 1,250.5 reads
                            // as 1250.5; unparsable text sets the field to 0.
                            float.TryParse(attribute.Value, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out m_fCustomerPricingMinValue);
                            break;
                        case "CustomerPricingMaxValue":
							float.TryParse(attribute.Value, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out m_fCustomerPricingMaxValue);
							break;
                        case "InvalidCustomerPriceMessage":
                            this.m_sInvalidCustomerPriceMessage = attribute.Value;
                            break;
						case "UsePartFiltering":
                            bool usePartFilteringOutparam;
                            // True only when the text parses and is true; bad text gives false
                            // instead of throwing, and AllowClientSelection follows the same rule.
                            UsePartFiltering = bool.TryParse(attribute.Value, out usePartFilteringOutparam) && usePartFilteringOutparam;
                            break;
                        case "AllowClientSelection":
                            bool allowClientSelectionOutputparam;
                            AllowClientSelection = bool.TryParse(attribute.Value, out allowClientSelectionOutputparam) && allowClientSelectionOutputparam;
                            break;
						case "MasterClientName":
                            MasterClientName = attribute.Value;
                            break;
                        case "UseProductGroupDates":
                            // Boolean.Parse accepts true or false in any letter case, with
                            // surrounding whitespace, and throws FormatException otherwise; the
                            // next three cases behave the same way.
                            UseProductGroupDates = Boolean.Parse(attribute.Value);
                            break;
                        case "AlwaysUsePartSelector":
                            AlwaysUsePartSelector = Boolean.Parse(attribute.Value);
                            break;
                        case "HidePriceInPartSelectorGrid":
                            HidePriceInPartSelectorGrid = Boolean.Parse(attribute.Value);
                            break;
                        case "EnableFractionalQuantityParts":
                            EnableFractionalQuantityParts = Boolean.Parse(attribute.Value);
                            break;
                    }
                }
			}
		}

		/// <summary>
		/// Walks the localized document without calling SetDefaults, so only the attributes it
		/// contains change current values, including those copied from the application
		/// configuration; a null result leaves everything as it was.
		/// </summary>
		public void LoadLocalizedConfiguration(DirectoryInfo configDir)
		{
			XmlDocument localizedConfigSettings = TormeVex.ConfiguratorAndEditor.ConfiguratorUtilities.GetLocalizedConfiguration(configDir);

			if( localizedConfigSettings != null)
			{
				ProcessTree(localizedConfigSettings.DocumentElement);
			}
		}

		/// <summary>
		/// Builds the path to ParadigmPlusParts.mdb. Only a terminal session with the shared app
		/// folder enabled uses the terminal server layout; otherwise the file sits under the given
		/// directory in "pk&lt;version&gt;". For example, version 5 gives
		/// "...\pk5\ParadigmPlusParts.mdb".
		/// </summary>
		public string GetPathToUnbrandedPartsDatabase(int PartsPKVersionNumber, string AppPartsConfiguratorDirectory)
		{
			// Both terminal branches append \Configurators\PT\PT1\pk<version>\ and the database
			// file name. The base is the machine base directory when the OperatingFolder flag is
			// set, and TerminalServerDatabaseDirectory otherwise.
			string sPathToOnlyUnbrandedDatabase;
			//If terminal services and using shared app folder for terminal services get the directory placed in a variable instead of reading from the registry
            if (UseSharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
			
			{
				//Check if the database is to be shared
				if((this.SharedDatabasesForTerminalServices & TormeVex.SharedDatabasesForTerminalServices.OperatingFolder) == TormeVex.SharedDatabasesForTerminalServices.OperatingFolder)
				{
					//Database is shared across user profiles so get the "real" base directory for the machine
                    sPathToOnlyUnbrandedDatabase = TormeVex.TerminalServer.TerminalServer.GetTrueBaseDirectory() + "\\Configurators\\PT\\PT1\\" + "pk" + PartsPKVersionNumber.ToString() + "\\" + "ParadigmPlusParts.mdb";
				}
				else
				{
					//Use the customized directory for only this user
					sPathToOnlyUnbrandedDatabase = this.TerminalServerDatabaseDirectory + "\\Configurators\\PT\\PT1\\" + "pk" + PartsPKVersionNumber.ToString() + "\\" + "ParadigmPlusParts.mdb";	
				}
			}
			else
			{
				// Outside a terminal session, or without the shared app folder, only pk<version>
				// and the file name are appended, and the given directory is used as it stands.
				sPathToOnlyUnbrandedDatabase = AppPartsConfiguratorDirectory + "\\" + "pk" + PartsPKVersionNumber.ToString() + "\\" + "ParadigmPlusParts.mdb";					    
			}
			return sPathToOnlyUnbrandedDatabase;
		}

        /// <summary>
        /// Default false; only the AlwaysUsePartSelector attribute sets it, and SetDefaults does
        /// not clear it.
        /// </summary>
        public bool AlwaysUsePartSelector
        {
            get 
            { 
                return _alwaysUsePartSelector; 
            }
            private set 
            { 
                _alwaysUsePartSelector = value; 
            }
        }
		//For the Part Browser functionality
		public PartConfiguratorBehaviorType PartConfiguratorBehaviorType
		{
			get
			{
				return this.m_PartConfiguratorBehaviorType;
			}
		}
		public string StockUnitDXFSharedDirectory
		{
			get
			{
				return this.m_sStockUnitDXFSharedDirectory;
			}
		}
		public string StockUnitPPXSharedDirectory
		{
			get
			{
				return this.m_sStockUnitPPXSharedDirectory;
			}
		}
		public bool ReturnAllBrandsIfNoneSpecifiedInSecurity
		{
			get
			{
				return m_bReturnAllBrandsIfNoneSpecifiedInSecurity;
			}
		}
		public bool RemovePartsBrowser
		{
			get
			{
				return this.m_bRemovePartsBrowser;
			}
		}
		public string SqlSeverConnectionString
		{
			get
			{
				return this.m_sConnectionString;
			}
		}
		public bool AddPriceAsModifier
		{
			get
			{
				return this.m_AddPriceAsModifier;
			}
		}
		public bool RecalculateDiscounts
		{
			get
			{
				return this.m_RecalculateDiscounts;
			}
		}
		public string DiscountName
		{
			get
			{
				return this.m_sDiscountName;
			}
		}
		public bool BucketDiscounting
		{
			get
			{
				return this.m_BucketDiscounting;
			}
		}
		public bool HidePrice
		{
			get
			{
				return this.m_HidePrice;
			}
		}
        public bool HidePriceInPartSelectorGrid { get; private set; }
        public CutLengthPriceDisplayOption CutLengthPriceDisplay
		{
			get
			{
				return this.m_CutPriceOpt;
			}
		}
		public bool UseTokenFiltering
		{
			get
			{
				return this.m_UseTokenFiltering;
			}
		}
		/// <summary>
		/// Publicly settable, unlike most settings; the constructor uses this setter to apply the
		/// application configuration's value.
		/// </summary>
		public string TerminalServerDatabaseDirectory
		{
			get
			{
				return this.m_sTerminalServerDatabaseDirectory;
			}
			set
			{
				this.m_sTerminalServerDatabaseDirectory = value;
			}
		}
		public bool UseSharedAppFolderForTerminalServices
		{
			get
			{
				return this.bUseSharedAppFolderForTerminalServices;
			}
			set
			{
				this.bUseSharedAppFolderForTerminalServices = value;
			}
		}
        /// <summary>
        /// Treated as a set of flags; GetPathToUnbrandedPartsDatabase checks the OperatingFolder
        /// bit.
        /// </summary>
        public TormeVex.SharedDatabasesForTerminalServices SharedDatabasesForTerminalServices
		{
			get
			{
				return this.m_eSharedDatabasesForTerminalServices;
			}
			set
			{
				this.m_eSharedDatabasesForTerminalServices = value;
			}
		}
		/// <summary>
		/// Starts at -1; no XML attribute sets it, only the application configuration or a caller.
		/// </summary>
		public int TerminalServicesSharedPKDatabaseMinimumPKVersion
		{
			get
			{
				return this.m_iTerminalServicesSharedPKDatabaseMinimumPKVersion;
			}
			set
			{
				this.m_iTerminalServicesSharedPKDatabaseMinimumPKVersion = value;
			}
		}
		public bool EnableBrands
		{
			get { return this.m_bEnableBrands; }
		}

        public string ParadigmPlusDatabaseConnectionString
        {
            get { return this.m_sParadigmPlusDatabaseConnectionString; }
        }

        public string InventoryConnectionString
        {
            get { return this.m_sInventoryConnectionString; }
        }

        public bool PartsLineAllowInstallableFlag
        {
            get { return this.m_bPartsLineAllowInstallableFlag; }
        }

        public string PartsLineInstallableFlagName
        {
            get { return this.m_sPartsLineInstallableFlagName; }
        }

        public bool PartsLineAllowLaborCharge
        {
            get { return this.m_bPartsLineAllowLaborCharge; }
        }

        public bool ShowCustomerPricing
        {
            get { return this.m_bShowCustomerPricing; }
        }

        public string CustomerPricingFieldName
        {
            get { return this.m_sCustomerPricingFieldName; }
        }

        public float CustomerPricingMinValue
        {
            get { return this.m_fCustomerPricingMinValue; }
        }

        public float CustomerPricingMaxValue
        {
            get { return this.m_fCustomerPricingMaxValue; }
        }

        public string InvalidCustomerPriceMessage
        {
            get { return this.m_sInvalidCustomerPriceMessage; }
        }

        public bool UsePartFiltering { get; private set; }

        /// <summary>
        /// Unlike its neighbours, this has a public setter, so callers can change it after loading.
        /// </summary>
        public bool AllowClientSelection { get; set; }

        /// <summary>
        /// Always NON STOCK after loading, because only SetDefaults assigns it.
        /// </summary>
        public string NonStockPartType { get; private set; }

        /// <summary>
        /// Null unless a MasterClientName attribute is present, since SetDefaults does not assign
        /// it.
        /// </summary>
        public string MasterClientName { get; private set; }

        public bool UseProductGroupDates { get; private set; } 

        public bool EnableFractionalQuantityParts
        {
            get { return _enableFractionalQuantityParts; }
            private set { _enableFractionalQuantityParts = value; }
        } 
    }
}
