/*
 * Builds one settings object for the scheduler by decrypting a config file, parsing the result as
 * XML and copying recognised attributes into fields and properties. Each constructor first assigns
 * its own block of defaults. It then calls InitVariables for a second block of defaults and
 * Initialize for the load itself, either directly or through
 * ServerProcessingConfigurationInitialization. Initialize works out the config folder, has
 * Encryption return plain XML text, and hands the root element to ProcessTree. ProcessTree walks
 * the nodes depth-first and lets ProcessNode match each attribute name against one large switch,
 * while elements marked as LoadXML are kept whole for GetLoadedXML. After the walk, a
 * dealer-manufacturing pass forces several switches on, and Clone rebuilds a fresh instance by
 * repeating the whole load from the stored paths.
 */
#region Using Directives

using System;
using System.Collections.Generic;

using System.IO;
using System.Linq;

using System.Xml;
using System.Reflection;
using System.Globalization;
using TormeVex.Scheduling;
using TormeVex.Security;
using TormeVex.SeparationMode;
using System.Text.RegularExpressions;
using TormeVex;
using System.Drawing;
using TormeVex.Purchasing;

#endregion

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// This class holds the scheduler settings loaded from the encrypted config file. Every field
    /// first receives a built-in default. Values found in the file's XML then replace those
    /// defaults. A few values are derived or forced after loading.
    /// </summary>
    public partial class SchedulerConfiguration
    {
        #region Constructors
        /// <summary>
        /// This constructor loads from the given config folder. A null or empty path falls back to
        /// the assembly's own folder. The second path is stored for Clone.
        /// </summary>
        public SchedulerConfiguration(string ConfigFilePath, string BraberenConfigFilePath)
        {
            // These defaults are repeated word for word in all three constructors, so a new
            // default belongs in each copy, or in InitVariables, which every constructor also
            // runs. Six of them are assigned the same values again by InitVariables after this
            // block: the help file path, the variance-reason flag, the comment label and the three
            // purchase-order integration strings. Changing one of those six here alone has no
            // visible effect.
            m_ApplicationPath = string.Empty;
            m_sHelpFilePath = "";
            m_ShowVarianceReasons = true;
            m_PurchaseOrderCommentLabel = "Comment";
            m_PurchaseOrderIntegrationClass = "";
            m_PurchaseOrderIntegrationAssembly = "";
            m_PurchaseOrderIntegrationFilePath = "";
            m_sInvoicePrintFilePath = "";
            m_sDashboardVirtualPath = "";
            m_sStartPage = string.Empty;
            m_SchedulerChangeStartDateOptions = "1,2,3";
            m_sCapacityCompareType = "BOTH";
            m_SetWOLocationToShipmentLocation = true;
            // Each instance gets its own dictionary here. It must exist before Initialize runs,
            // because the PurchaseOrderIntegrations case calls Add on it directly while the tree
            // is walked. InitVariables does not recreate it.
            m_dcPOIntegrationDictionary = new Dictionary<string, string>(); 
            m_ShippingETAEmailFaxReportID = "";
            m_sQuoteShippingAddressCustomField1Filter = "";
            m_ScanToShipmentShowDetails = true;
            // Created empty here and never recreated by InitVariables. It must exist before
            // loading, because the ScanToShipmentStatusColors case adds to it for each child
            // element that has a non-blank Color attribute.
            m_ScanToShipmentStatusColors = new Dictionary<string, Color>();
            // Stored as the text form of Guid.Empty, not as a Guid. The MultiSiteID case replaces
            // it with the attribute text exactly as written and makes no check that the text is a
            // GUID at all.
            m_sMultiSiteID = Guid.Empty.ToString();
            m_sQuoteShippingAddressLotFilter = string.Empty;
            m_sBoneyardItemMasterCodePrefix = "BY_";
            m_sPrintFaxInvoicesSortOrder = "SalesOrderNumber";
            m_sReturnDisplayName = "Return";
            m_sShipDateCommunicationEmailHeader = "Planned ship dates have changed for quote #QUOTENUM#";
            m_bManufacturingModuleShowCheckBoxes = true;
            // The value -1 stays until a RedateBackorderReasonID attribute supplies a number. That
            // case uses Convert.ToInt32, so non-numeric text throws and ends the load rather than
            // keeping -1.
            m_sRedateBackorderReasonID = -1;
            m_sLinkedPartsDisplayName = "Linked Parts";
            m_sTrackPointMassMaintenanceFileLocation = "";
            // InitVariables does not touch this field, so PromptForNone is the final value for a
            // file that has no RelatedChildScheduleCompletionBehavior attribute.
            m_eRelatedChildScheduleCompletionBehavior = RelatedChildScheduleCompletionBehaviors.PromptForNone;
            // Neither of these two switches is reset by InitVariables, so true is their final
            // value when the file is silent about them.
            m_AutoGenerateVendorPOIntegrationFile = true;
            m_AutoGenerateVendorPOIntegrationFileOnSend = true;
			// Both start true and stay so when the file has no matching attribute.
			// StartDateAutoOverRide is read with TryParse straight into its field, so text other
			// than true or false in the file clears it.
			m_AllowNegativeInvoice = true;
			m_StartDateAutoOverRide = true;
			// Returned unchanged by ViewValueNotFoundText. Its case has no empty check, so an
			// empty attribute in the file replaces this text with an empty string.
			m_sViewValueNotFoundText = "Not Found";
            // The inventory report pair is replaced by any attribute value, including an empty
            // one. The programming-point pair below behaves differently, because its cases ignore
            // empty values and so keep these built-in names.
            m_sInventoryReportAssembly = "InventoryManager.BaseReportCreator";
            m_sInventoryReportClass = "ZALDETIA.InventoryManager.BaseReportCreator";
            m_sProgrammingPointAssembly = "CalnovioProgrammingPoints";
            m_sProgrammingPointClass = "ZALDETIA.SchedulerNET.CalnovioProgrammingPoints";

            // Runs after the defaults above so that InitVariables and the file load can layer
            // their values over them. Moving this call earlier would let the assignments above
            // overwrite values read from the file.
            ServerProcessingConfigurationInitialization(ConfigFilePath, BraberenConfigFilePath);
        }
        /// <summary>
        /// This constructor behaves like the two-path constructor, but a non-empty third argument
        /// replaces the FENMEROConnectionString found in the file.
        /// </summary>
        public SchedulerConfiguration(string ConfigFilePath, string BraberenConfigFilePath, string OverrideFENMEROConnectionString)
        {
            // The same default block as in the two-path constructor. The copies are not shared, so
            // the blocks must be kept in step by hand.
            m_ApplicationPath = string.Empty;
            m_sHelpFilePath = "";
            m_ShowVarianceReasons = true;
            m_PurchaseOrderCommentLabel = "Comment";
            m_PurchaseOrderIntegrationClass = "";
            m_PurchaseOrderIntegrationAssembly = "";
            m_PurchaseOrderIntegrationFilePath = "";
            m_sInvoicePrintFilePath = "";
            m_sDashboardVirtualPath = "";
            m_sStartPage = string.Empty;
            m_SchedulerChangeStartDateOptions = "1,2,3";
            m_sCapacityCompareType = "BOTH";
            m_SetWOLocationToShipmentLocation = true;
            m_dcPOIntegrationDictionary = new Dictionary<string, string>();
            m_ShippingETAEmailFaxReportID = "";
            m_sQuoteShippingAddressCustomField1Filter = "";
            m_ScanToShipmentShowDetails = true;
            m_ScanToShipmentStatusColors = new Dictionary<string, Color>();
            m_sMultiSiteID = Guid.Empty.ToString();
            m_sQuoteShippingAddressLotFilter = string.Empty;
            m_sBoneyardItemMasterCodePrefix = "BY_";
            m_sPrintFaxInvoicesSortOrder = "SalesOrderNumber"; 
            m_sReturnDisplayName = "Return";
            m_sShipDateCommunicationEmailHeader = "Planned ship dates have changed for quote #QUOTENUM#";
            m_bManufacturingModuleShowCheckBoxes = true;
            m_sRedateBackorderReasonID = -1;
            m_sLinkedPartsDisplayName = "Linked Parts";
            m_sTrackPointMassMaintenanceFileLocation = "";
            m_eRelatedChildScheduleCompletionBehavior = RelatedChildScheduleCompletionBehaviors.PromptForNone;
            m_AutoGenerateVendorPOIntegrationFile = true;
            m_AutoGenerateVendorPOIntegrationFileOnSend = true;
			m_AllowNegativeInvoice = true;
			m_StartDateAutoOverRide = true;
			m_sViewValueNotFoundText = "Not Found";
            m_sInventoryReportAssembly = "InventoryManager.BaseReportCreator";
            m_sInventoryReportClass = "ZALDETIA.InventoryManager.BaseReportCreator";
            m_sProgrammingPointAssembly = "CalnovioProgrammingPoints";
            m_sProgrammingPointClass = "ZALDETIA.SchedulerNET.CalnovioProgrammingPoints";

            // The override must be stored before loading starts, because the
            // FENMEROConnectionString case reads it during ProcessNode.
            m_sOverrideFENMEROConnectionString = OverrideFENMEROConnectionString;

            // Runs the same loading sequence as the two-path constructor. The only difference in
            // outcome is the FENMERO connection string chosen inside ProcessNode.
            ServerProcessingConfigurationInitialization(ConfigFilePath, BraberenConfigFilePath);
        }

        /// <summary>
        /// Order matters here. The paths must be stored before Initialize reads them. InitVariables
        /// must reset the defaults first so that Initialize can layer file values on top of them.
        /// The iteration limit set here (300) differs from the parameterless constructor's 600, so
        /// the two kinds of instance start from different solver defaults.
        /// </summary>
        private void ServerProcessingConfigurationInitialization(string ConfigFilePath, string BraberenConfigFilePath)
        {
            // Clone later reads both fields back, so they keep the caller's values unchanged,
            // including null or empty.
            sConfigFilePath = ConfigFilePath;
            sBraberenConfigFilePath = BraberenConfigFilePath;

            // These four identifiers start empty or zero. They change only when the file carries
            // ClientID, ConfiguratorID, ConfiguratorVersion or PKVersion.
            m_gConfiguratorID = Guid.Empty;
            m_gConfiguratorVersion = Guid.Empty;
            m_gClientID = Guid.Empty;
            m_nPKVersion = 0;
            m_iCSPMaxNumIterations = 300;
            // InitVariables leaves the per-iteration time limit alone, so it has to be set here,
            // and again in the parameterless constructor, to be zero before the file is read.
            m_dCSPMaxTimeIteration = 0;
            // These two flags are cleared here and not in InitVariables. The parameterless
            // constructor relies on their CLR default of false instead, which gives the same
            // starting value.
            m_ShipmentOverCapacity = false;
            m_bSkipCreateProductionRun = false;

            // InitVariables also replaces m_aLoadXML and m_oMachines with new empty lists, so
            // anything stored in them before this call is discarded.
            InitVariables();
            Initialize();
        }

        /// <summary>
        /// The parameterless form always loads from the assembly's folder. It starts the solver at
        /// 600 iterations, where the path-based constructors start at 300.
        /// </summary>
        public SchedulerConfiguration()
        {
            // A third copy of the default block. Unlike the path-based constructors, this one
            // never sets sConfigFilePath, so the field stays null and Initialize falls back to the
            // assembly's folder.
            m_ApplicationPath = string.Empty;
            m_sHelpFilePath = "";
            m_ShowVarianceReasons = true;
            m_PurchaseOrderCommentLabel = "Comment";
            m_PurchaseOrderIntegrationClass = "";
            m_PurchaseOrderIntegrationAssembly = "";
            m_PurchaseOrderIntegrationFilePath = "";
            m_sInvoicePrintFilePath = "";
            m_sDashboardVirtualPath = "";
            m_sStartPage = string.Empty;
            m_SchedulerChangeStartDateOptions = "1,2,3";
            m_sCapacityCompareType = "BOTH";
            m_SetWOLocationToShipmentLocation = true;
            m_dcPOIntegrationDictionary = new Dictionary<string, string>();
            m_ShippingETAEmailFaxReportID = "";
            m_sQuoteShippingAddressCustomField1Filter = "";
            m_ScanToShipmentShowDetails = true;
            m_ScanToShipmentStatusColors = new Dictionary<string, Color>();
            m_sMultiSiteID = Guid.Empty.ToString();
            m_sQuoteShippingAddressLotFilter = string.Empty;
            m_sBoneyardItemMasterCodePrefix = "BY_";
            m_sPrintFaxInvoicesSortOrder = "SalesOrderNumber";
            m_sReturnDisplayName = "Return";
            m_sShipDateCommunicationEmailHeader = "Planned ship dates have changed for quote #QUOTENUM#";
            m_bManufacturingModuleShowCheckBoxes = true;
            m_sRedateBackorderReasonID = -1;
            m_sLinkedPartsDisplayName = "Linked Parts";
            m_sTrackPointMassMaintenanceFileLocation = "";
            m_eRelatedChildScheduleCompletionBehavior = RelatedChildScheduleCompletionBehaviors.PromptForNone;
            m_AutoGenerateVendorPOIntegrationFile = true;
            m_AutoGenerateVendorPOIntegrationFileOnSend = true;
			m_AllowNegativeInvoice = true;
			m_StartDateAutoOverRide = true;
			m_sViewValueNotFoundText = "Not Found";
            m_sInventoryReportAssembly = "InventoryManager.BaseReportCreator";
            m_sInventoryReportClass = "ZALDETIA.InventoryManager.BaseReportCreator";
            m_sProgrammingPointAssembly = "CalnovioProgrammingPoints";
            m_sProgrammingPointClass = "ZALDETIA.SchedulerNET.CalnovioProgrammingPoints";
            // Per the constructors shown, this is the only place the iteration default is 600. A
            // value in the file replaces it either way.
            m_iCSPMaxNumIterations = 600;
            // Set here as well as in ServerProcessingConfigurationInitialization, because
            // InitVariables leaves both CSP iteration limits alone.
            m_dCSPMaxTimeIteration = 0;
            // No paths are stored on this path, so both path fields stay null. Clone passes those
            // nulls on, and the clone therefore also loads from the assembly's folder.
            InitVariables();
            Initialize();
        }
        #endregion
        #region Member Variables

        /// <summary>
        /// This is in seconds. It is used both as the starting timeout and as the replacement when
        /// the file gives 0.
        /// </summary>
        private const Int32 COMMAND_TIME_OUT = 90; // seconds
        /// <summary>
        /// Holds a bool that the ViewTagUseColumnName case fills with bare bool.Parse, so an
        /// unreadable value in the file aborts the load.
        /// </summary>
        private bool m_sViewTagUseColumnName;
        /// <summary>
        /// Names the config folder, not a file, because Initialize appends the file names itself. A
        /// null or empty value means the assembly's folder is used.
        /// </summary>
        private String sConfigFilePath;
        private String sBraberenConfigFilePath;
        private String m_sFENMEROConnectionString;
        private string sParadigmPlusConnectionString;
        private string m_sParadigmMasterConnectionString;
        private string m_sApplicationTitle;
        private Guid m_gTestUser;
        private string m_sDataAccessClass;
        private bool m_bIgnoreModelError;
        private bool m_bTableSort;
        private bool m_bShowTabCompleteOnSchedule;
        private bool m_bShowTabAllOnSchedule;
        private bool m_bErrorBeep;
        private bool m_bShipping;
        private string m_sShippingReport;
        private string m_sShippingNoPriceReport;
        private string m_sInvoiceReport;
        private string m_sPackingSlipReport;
        private bool m_bModelRun;
        /// <summary>
        /// Replaced by a new empty list in InitVariables. Each element whose MachineIntegrations
        /// attribute reads true then appends to it.
        /// </summary>
        private List<Machine> m_oMachines;
        private bool m_bShowManufacturingTab;
        private int m_iResolutionWidth;
        private int m_iResolutionHeight;
        private string m_sQuotesField5Filter;
        private bool m_bAllowScheduleOrderWithoutReceivingParts;
        private bool m_PurchaseOrderSentOnPrint;
        private bool m_bSchedules;
        private bool m_bShippingView;
        private bool m_bInvoiceView;
        private bool m_bShippingModule;
        private bool m_bAdvShippingModule;
        private bool m_bPlanShipment;
        private bool m_bTruckingModule;
        private ShippingInfoTypes m_eLocationRequired;
        private bool m_bShowAllPurchasedParts;
        private bool m_bBarcodeScanning;
        private int m_nDebuggingLevel;
        private bool m_bPerpetualInventory;
        private int m_iCSPMaxBarsAndParts;
        private int m_iCSPMaxMemory;
        /// <summary>
        /// Starts at 300 or 600 depending on the constructor. A CSPMaxNumIterations attribute
        /// replaces either value with whatever integer it holds.
        /// </summary>
        private int m_iCSPMaxNumIterations;
        private double m_dCSPMaxTimeIteration;
        private double m_dCSPMaxTime;
        private bool m_bAllowLinealOptimization;
        private int m_iBinsPerCart;
        private int m_iStartingCartNumber;
        private int m_iStartingBinNumber;
        private bool m_bGlassLabelIntegration;
        private bool m_bFOBVisible;
        private bool m_bPOElectronicFile;

        /// <summary>
        /// Holds the elements marked as LoadXML in document order, and GetLoadedXML searches it.
        /// The nodes still belong to the parsed XmlDocument, so that whole document stays reachable
        /// for as long as this instance holds them.
        /// </summary>
        private List<XmlNode> m_aLoadXML;
        private bool m_bInventoryTransfer; 
        private bool m_bInternalRequisition; 
        private Guid m_gConfiguratorID;
        private Guid m_gConfiguratorVersion;
        private Guid m_gClientID;
        private Int32 m_nPKVersion;
        private bool m_bSecuritySetting;
        private bool m_ReleaseRelatedWOBySO;
        private int m_iCommandTimeOut;
        private bool m_bAllowDuplicateShippingName;
        private bool m_bUpdateLoadDateWhenLoading;
        private bool m_bAutoIncrementCreditMemo;
        private bool m_bUseRemoting;
        private int m_iRemotingTCPPort;
        private string m_sRemotingServerName;
        private string m_sRemotingIPAddress;
        private bool m_ShipmentOverCapacity;
        private bool m_bSkipCreateProductionRun;
        private String m_sBnBView;
        private String m_sBnBVendor;
        private bool bShowReportOnBelowReorderPoint;
        private bool m_bPOBrarerelImage;
        private bool m_bCanRemoveWorkOrderOnShipmentClose;
        private bool m_bCanAddViewFieldOnShippingView;
        private bool m_bCanModifyScheduleLinkReport;
        private bool m_bShowChooseReportOnScanLabel;
        private string m_sDefaultPrinter;
        private bool m_bScanWithSP;
        private bool m_bShowToolCleanUpSO;

        private double m_fRowLockExpiration;
        private bool m_RestrictDoubleSavingInvoices;
        private bool m_bInvoiceSalesTaxFromLineItemTax;
        private bool m_bRestrictIncompleteWOinScanning;
        private bool m_bUseInvoiceStartCounter;
        private bool m_bGlassExportView;
        private String m_sOptimCustomer;
        private int m_iOptimPassword;
        private bool m_HideScheduleListColors;
        private String m_sInvoiceExtraDataHeader;
        private String m_sInvoiceExtraChargesHeader;
        private int m_iDefaultRadioButton;
        private bool m_AllowGroupByWindowForScanLabel;
        private bool m_MarkAllWOAsComplete;
        private int m_iFlushReleaseAssembliesCount;
        private bool m_BackgroundReleaseSchedules;
        private bool m_UseAttributesPKFiltering;
        private bool m_RequireBackOrderReason;
        /// <summary>
        /// Starts at the light color set in InitVariables. Only a well-formed red,green,blue string
        /// in AlternateRowColor changes it. A malformed string ends the load rather than falling
        /// back.
        /// </summary>
        private Color m_AlternateRowColor;
        private string m_sHelpFilePath;
        private bool m_ShowReleaseWarnings;
        private bool m_ScanWorkorderCompleteByAssemblies;
        private bool m_SendMessageForInProduction;
        private bool m_ShowVarianceReasons;
        private string m_PurchaseOrderCommentLabel;
        private Color m_BackOrderedColor;
        private string m_PurchaseOrderIntegrationClass;
        private string m_PurchaseOrderIntegrationAssembly;
        private string m_PurchaseOrderIntegrationFilePath;
        private string m_sInvoicePrintFilePath;
        private string m_sDashboardVirtualPath;
        private string m_sStartPage;
        private bool m_AllowSplitAssemblies;
        private bool m_ShowPurchaseOrderHoldDate;
		private bool m_bShowStartPageModule;
        private bool m_OptimizeCutListReport;
        private bool m_AllowInvoiceComplete;
        private string m_SchedulerChangeStartDateOptions;
        private bool m_EnableChangeStartWarning;
        private int m_ShipDateBufferDays;
        private bool m_PreventReleaseWithoutSpecialOrderPurchaseOrder;
        private string m_sCapacityCompareType;
        private bool m_ConfirmationProcess;
        private bool m_PrintInvoiceReportByClient;
        private bool m_UseMultipleCurrencies;
        private bool m_PurchaseOrderOutstandingFlag;
        private bool m_PromptPurchaseOrderOutstandingWhenOverReceiving;
        private bool m_PurchasingWarningForOverReceiving;
        private bool m_ReturnedGoods;
        private bool m_ContractAdjustments;
        private bool m_BranchFiltering;
        private bool m_InternalShipments;
        private bool m_SetWOLocationToShipmentLocation;
        private bool m_ShippingWarnOnInvalidLocation;
        private Dictionary<string, string> m_dcPOIntegrationDictionary;
        private bool m_ShippingETAModule;
        private string m_ShippingETAEmailFaxReportID;
        private string m_ApplicationPath;
        private bool m_UseWorkCalendar;
        private bool m_bPromptPurchaseLotCreation;
        private bool m_DropNumDescShippingManifest;
        private bool m_DropNumDescPackingSlip;
        private bool m_DropNumDescExceptionReport;
        private bool m_DealerSystem;
        private bool m_ShowAutoGeneratedItemMasterField;
        private string m_sQuoteShippingAddressCustomField1Filter;
        private bool m_DisplayBackorderQuantityInTracking;
        private bool m_ShowSurtax;
        private bool m_ScanToShipmentShowAllWorkOrders;
        private bool m_ScanToShipmentShowDetails;
        private Dictionary<string, Color> m_ScanToShipmentStatusColors;
        private bool m_bLoadBalancing;
        private string m_sMultiSiteID;
        private bool m_bUseServiceQuotes;
        private bool m_bShowTouchTimes;
        private bool m_bInvoiceServiceQuotesWhenAnyAppointmentComplete;
        private bool m_Boneyard;
        private bool m_SetPurchasedPartCommentAsLineItemComment;
        private bool m_LandedCosts;
        private string m_sQuoteShippingAddressLotFilter;
        private string m_sBoneyardItemMasterCodePrefix;
        private bool m_SendPurchaseOrderOnQuoteOrder;
        private string m_sPrintFaxInvoicesSortOrder;
        private bool m_PrintFaxInvoicesShowQuoteType;
        private string m_sReturnDisplayName;
        private bool m_MultiSite;
        private bool m_bGroupGridCollapseGroupsWhileLoading;
        private bool m_bGroupGridHideGroupBox;
        private bool m_PreventPrintingShippingPaperworkWhenPrinted;
        private PurchaseOrderSearchPrintType m_ePurchaseOrderSearchDefaultPrintOption;
        private bool m_SendShipDateCommunication;
        private string m_sShipDateCommunicationEmailHeader;
        private int m_iMinimumRedateDays;
        private bool m_bManufacturingModuleShowCheckBoxes;
        private int m_sRedateBackorderReasonID;
        private bool m_VendorDiscounts;
        private bool m_bDisallowAddingToCashDeposits;
        private bool m_EnableLinkedParts;
        private string m_sLinkedPartsDisplayName;
        private bool m_EnableAdvancedLotControl;
        private bool m_AlwaysClosePOOnScan;
        private bool m_AddPOVarianceOnScan;
        private int m_sDefaultScanOverReceivedVarianceReasonID;
        private int m_sDefaultScanUnderReceivedVarianceReasonID;
        private int m_sDefaultScanUnReceivedVarianceReasonID;
        /// <summary>
        /// Null when the file has no ScanReceiveNewPOInput attribute, since no default is assigned
        /// anywhere shown.
        /// </summary>
        private string m_sScanReceiveNewPOInput;
        private string m_sTrackPointMassMaintenanceFileLocation;
        private bool m_TrackPointMassMaintenance;
        private bool m_FilterPrintInvoicesByInvoiceMethod;
        private RelatedChildScheduleCompletionBehaviors m_eRelatedChildScheduleCompletionBehavior;
        private bool m_EnablePurchaseOrderReceivingThresholds;
        private bool m_EnablePOApprovalTiers;
        private bool m_AutoGenerateVendorPOIntegrationFile;
        private bool m_AutoGenerateVendorPOIntegrationFileOnSend;
        private bool m_InventoryTransferRequest;
        private bool m_AllowNegativeInvoice;
        /// <summary>
        /// Null when the attribute is absent. Unlike the other connection strings, it is copied
        /// verbatim and receives no pooling or packet-size prefix.
        /// </summary>
        private string m_sParadigmPlusPartsConnectionString;
        private bool m_bUseCustomerPriceForInvoicing;
        private bool m_StartDateAutoOverRide;
        private bool m_InvMgmtCreatePurchaseOrdersForItemsWithPurchaseQty;
        private bool m_bSharedAppFolderForTerminalServices;
        private bool m_bRequireBackOrderReasonForPlannedShipments;
        private bool m_AdjustPOInventoryForNonPerpetualAsPerpetual;
        private string m_sViewValueNotFoundText;
        private bool m_bShowCapacityTab;
        private bool m_bIsReasonRequiredOnWOPlanDate;
        private bool m_bAllowNewInvoiceCalculatedProportionally;
        private string m_sInventoryReportAssembly;
        private string m_sInventoryReportClass;
        private string m_sProgrammingPointAssembly;
        private string m_sProgrammingPointClass;
        /// <summary>
        /// Null unless the three-argument constructor supplied a value. The only reader during
        /// loading is the FENMEROConnectionString case.
        /// </summary>
        private string m_sOverrideFENMEROConnectionString;
        private bool m_bRestrictBinLocationToSubLocations;

        #endregion
        #region Configuration Loading

        /// <summary>
        /// The result reruns the whole load, so Clone can throw for the same reasons a constructor
        /// can. For example, it fails if the encrypted file has been changed or removed since this
        /// instance was built.
        /// </summary>
        public SchedulerConfiguration Clone()
        {
            // A clone is a fresh load of the same files, not a copy of this instance. Values
            // changed through public setters after loading are lost. A FENMERO override given to
            // the three-argument constructor is carried over, and the clone always starts from
            // the 300-iteration default set by the path-based constructors.
            return new SchedulerConfiguration(sConfigFilePath, sBraberenConfigFilePath, m_sOverrideFENMEROConnectionString);
        }

        /// <summary>
        /// The second layer of defaults, run by every constructor after its own default block and
        /// before Initialize. A field set here wins over the same field set in a constructor's
        /// block. A field set in neither place keeps its CLR default (false, 0, null or Guid.Empty)
        /// when the file is silent about it.
        /// </summary>
        private void InitVariables()
        {
            // Connection strings start empty, not null. Because the prefix is only added inside
            // their cases, a file without these attributes leaves them empty, with no pooling or
            // packet-size text at all.
            sParadigmPlusConnectionString = "";
            m_sFENMEROConnectionString = "";
            m_sParadigmMasterConnectionString = "";
            m_gTestUser = Guid.Empty;
            m_sDataAccessClass = "";
            m_bIgnoreModelError = false;
            m_bTableSort = false;
            m_bShipping = false;
            // One of the few module switches that start true. The file can turn it off only with a
            // valid boolean in ShowManufacturingTab, because that case uses bare bool.Parse.
            m_bShowManufacturingTab = true;
            m_sShippingReport = "";
            m_sShippingNoPriceReport = "";
            m_sInvoiceReport = "";
            m_sPackingSlipReport = "";
            m_bModelRun = false;
            // A new list for each load, so a clone never shares Machine objects with the instance
            // it came from.
            m_oMachines = new List<Machine>();
            // Both width and height start at 75. They change only when ResolutionWidth or
            // ResolutionHeight parses as an integer, and any integer is accepted.
            m_iResolutionWidth = 75;
            m_iResolutionHeight = 75;
            m_sQuotesField5Filter = "";
            m_bAllowScheduleOrderWithoutReceivingParts = false;
            // Starts true. Its case uses bare bool.Parse, so only a valid boolean can change it,
            // and any other text aborts the load.
            m_PurchaseOrderSentOnPrint = true;
            m_bSchedules = false;
            m_bShippingView = false;
            m_bInvoiceView = false;
            m_bShippingModule = false;
            m_bAdvShippingModule = false;
            m_bPlanShipment = false;
            m_bTruckingModule = false;
            // This is the enum member with value 0 until the file sets LocationRequirement.
            m_eLocationRequired = default(ShippingInfoTypes);
            m_bShowAllPurchasedParts = false;
            m_bBarcodeScanning = false;
            m_nDebuggingLevel = 0;
            m_bPerpetualInventory = false;
            m_bPOElectronicFile = false;
            m_bInventoryTransfer = false;
            m_bInternalRequisition = false;
            m_sViewTagUseColumnName = false;
            m_bGlassLabelIntegration = false;
            // Returned by GetApplicationName unless an ApplicationName attribute replaces it. That
            // case copies the text verbatim, so an empty attribute gives an empty title.
            m_sApplicationTitle = "Paradigm Nexus";
            // Solver defaults. CSPMaxBarsAndParts and CSPMaxMemory replace the first two through
            // plain int.Parse. CSPMaxTime starts at 0 and is read as a double with invariant
            // culture.
            m_iCSPMaxBarsAndParts = 35;
            m_iCSPMaxMemory = 45;
            m_dCSPMaxTime = 0;
            m_bAllowLinealOptimization = false;
            // Carts and bins are numbered from 1, with 16 bins to a cart, until BinsPerCart,
            // StartingCartNumber or StartingBinNumber override these values. None of the three is
            // range-checked. BinsPerCart can also be changed later through its public setter.
            m_iBinsPerCart = 16;
            m_iStartingCartNumber = 1;
            m_iStartingBinNumber = 1;
            m_bFOBVisible = false;
            // Reset to an empty list so that each load starts with no LoadXML elements and never
            // appends to a previous load's list.
            m_aLoadXML = new List<XmlNode>();
            // Remoting is off by default. The port, server name and address below are just
            // starting values. The port is read with int.Parse and the other two as raw text.
            m_bUseRemoting = false;
            m_iRemotingTCPPort = 6001;
            m_sRemotingServerName = "CalnoVioRemoting";
            m_sRemotingIPAddress = "0.0.0.0";
            // The timeout starts at the 90-second constant, so an absent CommandTimeOut attribute
            // and a value of 0 give the same result.
            m_iCommandTimeOut = COMMAND_TIME_OUT;
            m_bAllowDuplicateShippingName = false;
            // Among the boolean flags in this run, this is the only one that starts true.
            m_bUpdateLoadDateWhenLoading = true;
            m_bAutoIncrementCreditMemo = false;
            m_sBnBView = string.Empty;
            m_sBnBVendor = string.Empty;
            m_bGlassExportView = false;
            bShowReportOnBelowReorderPoint = false;
            m_bPOBrarerelImage = false;
            m_bCanRemoveWorkOrderOnShipmentClose = false;
            m_bCanAddViewFieldOnShippingView = false;
            m_bCanModifyScheduleLinkReport = false;
            m_bShowChooseReportOnScanLabel = false;
            m_sDefaultPrinter = string.Empty;
            m_bScanWithSP = false;
            m_bShowToolCleanUpSO = false;
            // Schedules-module paging starts in the foreground with 750 rows a page. The
            // foreground flag can be changed only by a SearchStyleWithVirtualListview attribute,
            // in either of its accepted spellings.
            SchedulesModuleLoadsDataInForeground = true;
            SchedulesModuleRowsPerPage = 750;
            // The refresh interval starts at 240 and each module starts with a limit of three
            // background views.
            BackgroundViewsRefreshInterval = 240;
            MaxNumberOfBackgroundViewsSchedulesPending = 3;
            MaxNumberOfBackgroundViewsSchedulesWIP = 3;
            MaxNumberOfBackgroundViewsPurchasing = 3;
            MaxNumberOfBackgroundViewsShipping = 3;
            MaxNumberOfBackgroundViewsManufacturing = 3;
            // The local cache database lives in the assembly's folder. For example, with the
            // assembly at "C:\app\Lib.dll", the string becomes "Data Source=C:\app\mpview.sdf;"
            // followed by the password part. The cut at the last backslash removes the file name
            // and keeps the folder.
            LocalCacheDBConnectionstring = "Data Source=" + AssemblyLocation;
            LocalCacheDBConnectionstring = LocalCacheDBConnectionstring.Substring(0, LocalCacheDBConnectionstring.LastIndexOf("\\"));
            LocalCacheDBConnectionstring += "\\mpview.sdf;Password = '<LOCAL_CACHE_DB_PASSWORD>';";
            // Cache thresholds start at 3 intervals before the refresh rate is reduced, and at 8
            // intervals or 45 minutes before a view is removed. Each has a matching attribute read
            // with plain int.Parse.
            ReduceCacheViewRefreshRateAfterIntervals = 3;
            RemoveCacheViewAfterIntervals = 8;
            RemoveCacheViewAfterMinutes = 45;
            EnableIndexedViewToggle = false;
            // Each upload setting here can be replaced by an attribute of the same name. The five
            // string properties also have public setters, so callers can change them after
            // loading.
            PerformanceLogFTPHost = "perflog.example";
            PerformanceLogFTPUserName = "perfloguser";
            PerformanceLogFTPPassword = "<PERFORMANCE_LOG_FTP_PASSWORD>";
            PerformanceLogFTPSSHHostKeyFingerprint = "<PERFORMANCE_LOG_FTP_HOST_KEY_FINGERPRINT>";
            PerformanceLogFTPFolder = "/home/perfloguser/uploads/";
            PerformanceLogFTPPort = 4422;
            // This is the enum member with value 0 until the file sets SeparationMode.
            SeparationMode = default(SeparationMode);
            // Invoice double-save protection and line-item tax both start true. Both cases use
            // bare bool.Parse, so only valid boolean text changes them.
            m_RestrictDoubleSavingInvoices = true;
            m_bInvoiceSalesTaxFromLineItemTax = true;
            m_bRestrictIncompleteWOinScanning = false;
            m_bUseInvoiceStartCounter = false;
            m_sOptimCustomer = "Example Licensee";
            // LinealOptimizationPassword is parsed as an int, so it starts at 0, and non-numeric
            // text in the file aborts the load.
            m_iOptimPassword = 0;
            m_HideScheduleListColors = false;
            m_sInvoiceExtraDataHeader = "";
            m_sInvoiceExtraChargesHeader = "";
            // The shipment-completion choice starts at 1. The file value is taken with int.Parse
            // and is not checked against any range.
            m_iDefaultRadioButton = 1;
            m_AllowGroupByWindowForScanLabel = false;
            m_MarkAllWOAsComplete = false;
            // Starts at 100. Zero or negative numbers from the file are kept as given, because
            // plain int.Parse applies no bound.
            m_iFlushReleaseAssembliesCount = 100;
            m_BackgroundReleaseSchedules = false;
            m_UseAttributesPKFiltering = false;
            m_RequireBackOrderReason = false;
            // Color.FromArgb with three arguments gives a fully opaque color. The file parse uses
            // the same overload, so colors read from the file are opaque too.
            m_AlternateRowColor = Color.FromArgb(225, 255, 255);
            // These six repeat values already assigned in the constructors. Because they run
            // later, these are the effective defaults.
            m_sHelpFilePath = "";
            m_ShowReleaseWarnings = true;
            m_ScanWorkorderCompleteByAssemblies = false;
            m_SendMessageForInProduction = false;
            m_ShowVarianceReasons = true;
            m_PurchaseOrderCommentLabel = "Comment";
            m_BackOrderedColor = Color.FromArgb(153, 153, 255);
            m_PurchaseOrderIntegrationClass = "";
            m_PurchaseOrderIntegrationAssembly = "";
            m_PurchaseOrderIntegrationFilePath = "";
            // Returns require shipping by default. Its case uses Convert.ToBoolean, which throws
            // on text that is not a boolean.
            ReturnsRequireShipping = true;
            ServiceOrderManufacturedLinesAreShipped = false;
            InvoiceServiceQuotesWithResourceScheduling = true;
            HideQuantitiesOnInvAdjustmentScanForm = false;
            DefaultInventoryAdjustmentScanReason = string.Empty;
            // Scan form defaults are a pipe delimiter and the LOC, SL and SO prefixes. Their cases
            // copy the attribute text as-is, so an empty attribute gives an empty delimiter or
            // prefix.
            ScanFormDelimiter = "|";
            BinCartAreInts = false;
            LocationScanningPrefix = "LOC";
            SubLocationScanningPrefix = "SL";
            SalesOrderScanningPrefix = "SO";
            // Both integration-data clearing flags start true, but their cases differ on bad text.
            // The purchase-order flag uses Convert.ToBoolean and throws. The
            // purchased-parts-groups flag parses into a local and keeps true.
            ClearPurchaseOrderIntegrationDataOnUpdate = true;
            ClearPurchasedPartsGroupsIntegrationDataOnUpdate = true;
            ScanAssemblyToShipmentLoadChildAssembliesVisibility = ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues.Hidden;
            ScanAssemblyToShipmentLoadChildDefault = ScanAssemblyToShipmentLoadChildDefaultValues.Unchecked;
            CombineInternalRequisitionPartsIntoSinglePurchaseOrder = false;
            PreventChangingQuantityInMassMaintenance = false;
            ReportDataSourcePath = string.Empty;
            MachineIntegrationDataSourcePath = string.Empty;
            MaxNumberOfDatesToCheckForValidStartDates = 60;
            UseProductionSequencing = false;
            ViewFieldCustomizerAssembly = string.Empty;
            ViewFieldCustomizerClass = string.Empty;
            EnableShipmentCompletionReports = false;
            SendShippingCompletionReportSubject = string.Empty;
            SendShippingCompletionReportToEmailID = string.Empty;
            // Both report timeouts share the 30000 default but are read from different attributes:
            // ActiveReportsTimeout and PrintReportTimeout.
            ActiveReportsTimeout = 30000;
            PreventLoadForCreditHold = false;
            InventoryForecastGroupSize = 10;
            PrintActiveReportTimeout = 30000;
            PrintReportTimeoutNumberOfPages = 0;
            ProofOfDeliveryInvoicingDelay = 0;
            SendShippingCompletionReportOnLoading = false;
            m_bRestrictBinLocationToSubLocations = false;
            // The instruction text starts as Qty. Any attribute value replaces it, including an
            // empty one.
            PartInstructionForOptimizePartsWithMultipleQty = "Qty";
            // The default is true. Only a readable boolean in the file can change it.
            DisablePrintPOWithoutApproval = true;
            // This is the lowest status at which scan-complete is allowed. The file can change it
            // only with a recognised ScheduledStatus name or number.
            MinWorkOrderStatusToAllowScanComplete = ScheduledStatus.Released;
        }

        /// <summary>
        /// This is virtual and called from every loading constructor. An override therefore runs
        /// before a derived class's constructor body, and sees only fields that the base
        /// constructor and InitVariables have set.
        /// </summary>
        public virtual void Initialize()
        {
            // The stored application path always ends in a backslash. For example,
            // "C:\app\Lib.dll" becomes "C:\app\". Callers can append a file name directly.
            m_ApplicationPath = AssemblyLocation;
            m_ApplicationPath = m_ApplicationPath.Substring(0, m_ApplicationPath.LastIndexOf("\\")) + "\\";

            Encryption encryption = new Encryption();
            // Kept separate from configFolder so that the assembly's own folder can be compared
            // with the config folder below.
            string assemblyFolder = AssemblyLocation;
            string configFolder;
            // When a config path is given, it names the folder itself. The appended backslash lets
            // the shared LastIndexOf step below keep the whole path. For example, "D:\cfg" becomes
            // "D:\cfg\" and then "D:\cfg". Without a path, the assembly file path is used and its
            // last segment is cut instead. For example, "C:\app\Lib.dll" becomes "C:\app".
            if (sConfigFilePath != null && sConfigFilePath.Length > 0)
                configFolder = sConfigFilePath + "\\";
            else
                configFolder = AssemblyLocation;

            configFolder = configFolder.Substring(0, configFolder.LastIndexOf("\\"));
            // Both file names are fixed and only the folder varies. The encrypted settings file
            // must sit directly in the config folder.
            string encryptedConfigFile = configFolder + "\\scheduler.config.enc";
            string ipConfigFile = configFolder + "\\schedulerIP.config";
            // Cut the same way as the fallback config folder. So when no config path is given, the
            // two folder strings are equal and the local IP-file check below is skipped.
            assemblyFolder = assemblyFolder.Substring(0, assemblyFolder.LastIndexOf("\\"));

            // When the config folder differs from the assembly folder, a schedulerIP.config
            // sitting next to the assembly takes priority over the one in the config folder. The
            // config folder's copy is used only when no local one exists.
            if (assemblyFolder != configFolder)
            {
                string localIPConfigFile = assemblyFolder + "\\schedulerIP.config";
                // Only existence is checked here and the file is not opened. A local file that
                // exists is chosen even if it later turns out to be unreadable.
                if (new FileInfo(localIPConfigFile).Exists)
                    ipConfigFile = localIPConfigFile;
            }

            // Decryption and the IP-file step both happen inside Encryption. Only the returned
            // plain XML string is parsed here, and a failure in either step or in LoadXml
            // propagates out of the constructor.
            string configXml = encryption.DecryptAndUpdateIP(encryptedConfigFile, ipConfigFile);
            XmlDocument document = new XmlDocument();
            // Turning off the resolver means the settings XML is parsed without fetching any
            // external DTD or entity it names. The decrypted text is used only as an in-memory
            // string.
            document.XmlResolver = null;
            document.LoadXml(configXml);
            // DocumentElement is the root element, so the walk starts there, and attributes on the
            // root element itself go through the same switch as any other element's.
            ProcessTree(document.DocumentElement);

            // This block must stay after ProcessTree. Dealer manufacturing forces these six
            // switches on regardless of what the file says for them, and running it earlier would
            // let the file turn them back off. It also means a file that sets any of them to false
            // has no effect while EnableDealerManufacturing is true.
            if (EnableDealerManufacturing)
            {
                // Setting EnableDealerManufacturing later through its public setter does not run
                // this block again. The six switches are forced only at load time.
                UseMultipleCurrencies = true;
                BranchFiltering = true;
                InventoryTransfer = true;
                InternalRequisition = true;
                BarcodeScanning = true;
                ScheduleView = true;
            }
        }

        /// <summary>
        /// This is a depth-first walk in document order. Every element's attributes go through the
        /// same switch, wherever the element sits in the tree. When the same attribute name appears
        /// on several elements, the last one visited wins. A null node is tolerated and simply ends
        /// that branch.
        /// </summary>
        private void ProcessTree(XmlNode node)
        {
            // Starts false so that a null node ends the branch without reaching node.HasChildNodes
            // below. The recursion depth equals the nesting depth of the settings XML.
            bool processChildren = false;
            if (node != null)
                processChildren = ProcessNode(node);

            // The && short-circuits, so node is dereferenced only when ProcessNode ran and
            // returned true.
            if (processChildren && node.HasChildNodes)
            {
                // Children are visited only when ProcessNode returned true. An element holding
                // MachineIntegrations, PurchaseOrderIntegrations or ScanToShipmentStatusColors is
                // therefore read twice: once by its own case, and again here, where each child's
                // attributes are matched against the full switch.
                for (XmlNode child = node.FirstChild; child != null; child = child.NextSibling)
                    ProcessTree(child);
            }
        }

        /// <summary>
        /// Names are compared case-insensitively and the first stored element wins. Null is
        /// returned when no LoadXML element has that name. A null name throws.
        /// </summary>
        public XmlNode GetLoadedXML(string Name)
        {
            // A linear scan over the stored elements in document order. The element's Name
            // includes any namespace prefix, so a prefixed element must be requested with its
            // prefix.
            foreach (XmlNode loadedNode in m_aLoadXML)
            {
                // Both sides are upper-cased with the current culture before the comparison.
                if (loadedNode.Name.ToUpper() == Name.ToUpper())
                    return loadedNode;
            }
            return null;
        }

        /// <summary>
        /// Applies one node's attributes to this instance and tells ProcessTree whether to descend.
        /// It returns false only for a LoadXML element. Every other element, and every non-element
        /// node, returns true, even when none of its attributes matched a case.
        /// </summary>
        private bool ProcessNode(XmlNode node)
        {
            // Only the CSPMaxTimeIteration, CSPMaxTime and RowLockExpiration cases pass this
            // provider. The other numeric cases parse with the current culture.
            IFormatProvider invariant = CultureInfo.InvariantCulture;
            bool processChildren = true;

            // Only elements carry settings. Other node types report true, but they have no
            // children to walk.
            if (node.NodeType != XmlNodeType.Element)
                return processChildren;

            // Any attribute whose name contains "ConfigType" (a substring match) with the exact,
            // case-sensitive value "LoadXML" marks the whole element for raw retrieval. Such an
            // element is stored as-is and none of its attributes or descendants go through the
            // switch below. Callers read it back through GetLoadedXML.
            bool loadXml = false;
            // This pass checks every attribute before any of them is applied. A LoadXML marker
            // anywhere on the element, even listed after ordinary settings, therefore keeps all of
            // the element's settings from being applied.
            foreach (XmlAttribute attribute in node.Attributes)
            {
                if (attribute.Name.Contains("ConfigType") && attribute.Value == "LoadXML")
                    loadXml = true;
            }

            if (loadXml)
            {
                m_aLoadXML.Add(node);
                // Returning false stops ProcessTree from descending. Settings written inside a
                // LoadXML element are never applied as ordinary settings, even if their names
                // match a case below.
                return false;
            }

            // Each attribute is matched on its own, in document order. If any case throws, the
            // attributes processed before it stay applied, and the exception ends the whole load.
            foreach (XmlAttribute attribute in node.Attributes)
            {
                // Declared inside the loop, so it starts empty for every attribute. A
                // connection-string case can never pick up a prefix built for a different
                // attribute.
                string prefix = string.Empty;
                // Scratch variables shared by the cases. Each case that reads one of them assigns
                // it first, either directly or through an out argument.
                string value;
                bool flag;
                int number;

                // Attribute names are matched exactly and case-sensitively. An unknown name, or a
                // known one written in a different case, is skipped without any message.
                switch (attribute.Name)
                {
                    case "ParadigmPlusConnectionString":
                        // Missing pooling and packet-size settings are prepended, so values
                        // written in the file always win. For example, "Server=s;Database=d"
                        // becomes "POOLING=FALSE;PACKET SIZE=32767;Server=s;Database=d".
                        // "Pooling=True;Server=s" only gains the packet-size part. The check is a
                        // case-insensitive substring test, so a key written with spaces, such as
                        // "Pooling = true", is not recognised and a second pooling entry is added
                        // in front of it.
                        if (attribute.Value.ToUpper().IndexOf("POOLING=") == -1)
                            prefix += "POOLING=FALSE;";
                        if (attribute.Value.ToUpper().IndexOf("PACKET SIZE=") == -1)
                            prefix += "PACKET SIZE=32767;";
                        sParadigmPlusConnectionString = prefix + attribute.Value;
                        break;
                    // Uses the same prefix rule as the ParadigmPlusConnectionString case. For
                    // example, Pooling=true;Packet Size=4096;Server=m contains both keys once
                    // upper-cased, so it is stored unchanged.
                    case "ParadigmPlusMasterConnectionString":
                        if (attribute.Value.ToUpper().IndexOf("POOLING=") == -1)
                            prefix += "POOLING=FALSE;";
                        if (attribute.Value.ToUpper().IndexOf("PACKET SIZE=") == -1)
                            prefix += "PACKET SIZE=32767;";
                        m_sParadigmMasterConnectionString = prefix + attribute.Value;
                        break;
                    case "FENMEROConnectionString":
                        // An override passed to the three-argument constructor takes precedence
                        // over the file. A null or empty override falls back to the file's value.
                        // The pooling and packet-size defaults are then applied to whichever
                        // string won, exactly as for the other connection strings.
                        value = m_sOverrideFENMEROConnectionString;
                        // With the three-argument constructor, the override replaces the file's
                        // text on every element that carries this attribute. If no element carries
                        // it, the override is never used, and the connection string stays empty.
                        if (string.IsNullOrEmpty(value))
                            value = attribute.Value;
                        if (value.ToUpper().IndexOf("POOLING=") == -1)
                            prefix += "POOLING=FALSE;";
                        if (value.ToUpper().IndexOf("PACKET SIZE=") == -1)
                            prefix += "PACKET SIZE=32767;";
                        m_sFENMEROConnectionString = prefix + value;
                        break;
                    case "ArchiveConnectionString":
                        // Archive strings get the same prefix treatment. InitVariables sets no
                        // default for them, so ArchiveConnectionString is null rather than empty
                        // when the file lacks it.
                        value = attribute.Value;
                        if (value.ToUpper().IndexOf("POOLING=") == -1)
                            prefix += "POOLING=FALSE;";
                        if (value.ToUpper().IndexOf("PACKET SIZE=") == -1)
                            prefix += "PACKET SIZE=32767;";
                        ArchiveConnectionString = prefix + value;
                        break;
                    // Archive database and linked-server names are copied verbatim and stay null
                    // when absent.
                    case "ArchiveFENMERODatabaseName":
                        ArchiveFENMERODatabaseName = attribute.Value;
                        break;
                    case "ArchiveLinkedServerName":
                        ArchiveLinkedServerName = attribute.Value;
                        break;
                    case "TestUser":
                        try
                        {
                            // An invalid GUID is ignored silently, so the test user stays
                            // Guid.Empty, or whatever an earlier element set it to.
                            m_gTestUser = new Guid(attribute.Value);
                        }
                        catch
                        {
                        }
                        break;
                    // Copied as raw text. No check is made here that it names a class that can be
                    // found or loaded.
                    case "DataAccessClass":
                        m_sDataAccessClass = attribute.Value;
                        break;
                    case "IgnoreModelError":
                        try
                        {
                            // In this group, an unreadable value resets the flag to false instead
                            // of aborting the load.
                            m_bIgnoreModelError = bool.Parse(attribute.Value);
                        }
                        catch
                        {
                            m_bIgnoreModelError = false;
                        }
                        break;
                    case "TableSort":
                        try
                        {
                            m_bTableSort = bool.Parse(attribute.Value);
                        }
                        catch
                        {
                            m_bTableSort = false;
                        }
                        break;
                    // Shipping follows the reset-to-false pattern. True or FALSE are read as
                    // written, while text such as yes or 1 throws inside the try block and becomes
                    // false.
                    case "Shipping":
                        try
                        {
                            m_bShipping = bool.Parse(attribute.Value);
                        }
                        catch
                        {
                            m_bShipping = false;
                        }
                        break;
                    // The four report names start empty, so to readers a missing attribute and an
                    // empty one look the same.
                    case "ShippingReport":
                        m_sShippingReport = attribute.Value;
                        break;
                    case "ShippingNoPriceReport":
                        m_sShippingNoPriceReport = attribute.Value;
                        break;
                    case "InvoiceReport":
                        m_sInvoiceReport = attribute.Value;
                        break;
                    case "PackingSlipReport":
                        m_sPackingSlipReport = attribute.Value;
                        break;
                    case "ModelRun":
                        try
                        {
                            m_bModelRun = bool.Parse(attribute.Value);
                        }
                        catch
                        {
                            m_bModelRun = false;
                        }
                        break;
                    case "ResolutionWidth":
                        // Unreadable resolution values are ignored and the 75 default, or an
                        // earlier value, stays.
                        try
                        {
                            m_iResolutionWidth = int.Parse(attribute.Value);
                        }
                        catch
                        {
                        }
                        break;
                    case "ResolutionHeight":
                        try
                        {
                            m_iResolutionHeight = int.Parse(attribute.Value);
                        }
                        catch
                        {
                        }
                        break;
                    case "QuotesField5Filter":
                        m_sQuotesField5Filter = attribute.Value;
                        break;
                    case "AllowScheduleOrderWithoutReceivingParts":
                        // bool.Parse accepts only "true" or "false" (any case, with surrounding
                        // whitespace trimmed). Any other text, or an empty value, throws and
                        // aborts the whole load from the constructor. The same applies to every
                        // bare bool.Parse and int.Parse case below that has no try block.
                        m_bAllowScheduleOrderWithoutReceivingParts = bool.Parse(attribute.Value);
                        break;
                    // The ScheduleView attribute sets m_bSchedules. That field also backs the
                    // ScheduleView property, which the dealer-manufacturing block forces on after
                    // the walk.
                    case "ScheduleView":
                        m_bSchedules = bool.Parse(attribute.Value);
                        break;
                    case "ShippingView":
                        m_bShippingView = bool.Parse(attribute.Value);
                        break;
                    case "InvoiceView":
                        m_bInvoiceView = bool.Parse(attribute.Value);
                        break;
                    case "ShippingModule":
                        m_bShippingModule = bool.Parse(attribute.Value);
                        break;
                    case "AdvancedShippingModule":
                        m_bAdvShippingModule = bool.Parse(attribute.Value);
                        break;
                    case "PlanShipment":
                        m_bPlanShipment = bool.Parse(attribute.Value);
                        break;
                    case "TruckingModule":
                        m_bTruckingModule = bool.Parse(attribute.Value);
                        break;
                    case "LocationRequirement":
                        // Any integer is cast straight to the enum, with no range check.
                        // Non-numeric text throws.
                        m_eLocationRequired = (ShippingInfoTypes)int.Parse(attribute.Value);
                        break;
                    case "ShowAllPurchasedParts":
                        m_bShowAllPurchasedParts = bool.Parse(attribute.Value);
                        break;
                    case "BarcodeScanning":
                        m_bBarcodeScanning = bool.Parse(attribute.Value);
                        break;
                    // Any integer is accepted for the debugging level, including negative ones.
                    // Non-numeric text throws.
                    case "DebuggingLevel":
                        m_nDebuggingLevel = int.Parse(attribute.Value);
                        break;
                    // The three integer CSP limits use int.Parse in the current culture without
                    // thousands separators. Text such as 1,000 throws and ends the load.
                    case "CSPMaxBarsAndParts":
                        m_iCSPMaxBarsAndParts = int.Parse(attribute.Value);
                        break;
                    case "CSPMaxMemory":
                        m_iCSPMaxMemory = int.Parse(attribute.Value);
                        break;
                    // Replaces the 300 or 600 starting value chosen by the constructor, with no
                    // range check.
                    case "CSPMaxNumIterations":
                        m_iCSPMaxNumIterations = int.Parse(attribute.Value);
                        break;
                    case "CSPMaxTimeIteration":
                        // The CSP time limits are read with invariant culture, so the decimal
                        // point is always "." whatever the machine locale. The integer settings
                        // use plain int.Parse and are not affected by this.
                        m_dCSPMaxTimeIteration = double.Parse(attribute.Value, invariant);
                        break;
                    case "CSPMaxTime":
                        m_dCSPMaxTime = double.Parse(attribute.Value, invariant);
                        break;
                    case "MachineIntegrations":
                        if (bool.Parse(attribute.Value))
                        {
                            // Each child element becomes one Machine. Its MachineName,
                            // MachineAssembly and MachineClass children are read from inner text,
                            // and other child names are ignored. Machines are appended, so a
                            // second element with this attribute adds to the list rather than
                            // replacing it. When the flag is "false", the children are skipped
                            // here but the tree walk still visits them.
                            foreach (XmlNode machineNode in node.ChildNodes)
                            {
                                // A new Machine is added for each child node, even when none of
                                // the three settings below were found. For example, an XML comment
                                // among the children has no child nodes and still yields a Machine
                                // with none of these properties set.
                                Machine machine = new Machine();
                                foreach (XmlNode machineSetting in machineNode.ChildNodes)
                                {
                                    // Matched on the setting's element name, case-sensitively.
                                    // InnerText is taken verbatim, so MachineName written with
                                    // spaces around the text keeps those spaces.
                                    switch (machineSetting.Name)
                                    {
                                        case "MachineName":
                                            machine.MachineName = machineSetting.InnerText;
                                            break;
                                        case "MachineAssembly":
                                            machine.Assembly = machineSetting.InnerText;
                                            break;
                                        case "MachineClass":
                                            machine.Class = machineSetting.InnerText;
                                            break;
                                    }
                                }
                                m_oMachines.Add(machine);
                            }
                        }
                        break;
                    // Cart and bin settings use plain int.Parse. Zero and negative values are kept
                    // as given.
                    case "BinsPerCart":
                        m_iBinsPerCart = int.Parse(attribute.Value);
                        break;
                    case "StartingCartNumber":
                        m_iStartingCartNumber = int.Parse(attribute.Value);
                        break;
                    case "StartingBinNumber":
                        m_iStartingBinNumber = int.Parse(attribute.Value);
                        break;
                    case "PerpetualInventory":
                        m_bPerpetualInventory = bool.Parse(attribute.Value);
                        break;
                    case "LinealOptimization":
                        m_bAllowLinealOptimization = bool.Parse(attribute.Value);
                        break;
                    case "FOBVisible":
                        m_bFOBVisible = bool.Parse(attribute.Value);
                        break;
                    // This can turn off the manufacturing tab, which defaults to true. Non-boolean
                    // text aborts the load.
                    case "ShowManufacturingTab":
                        m_bShowManufacturingTab = bool.Parse(attribute.Value);
                        break;
                    case "POElectronicFile":
                        m_bPOElectronicFile = bool.Parse(attribute.Value);
                        break;
                    case "InventoryTransfer":
                        m_bInventoryTransfer = bool.Parse(attribute.Value);
                        break;
                    case "InternalRequisition":
                        m_bInternalRequisition = bool.Parse(attribute.Value);
                        break;
                    case "GlassLabelIntegration":
                        m_bGlassLabelIntegration = bool.Parse(attribute.Value);
                        break;
                    case "ViewTagUseColumnName":
                        m_sViewTagUseColumnName = bool.Parse(attribute.Value);
                        break;
                    case "ClientID":
                        // The GUID constructor throws on malformed text, which ends the load.
                        // Unlike TestUser, there is no try block here.
                        m_gClientID = new Guid(attribute.Value);
                        break;
                    case "ConfiguratorID":
                        m_gConfiguratorID = new Guid(attribute.Value);
                        break;
                    case "ConfiguratorVersion":
                        m_gConfiguratorVersion = new Guid(attribute.Value);
                        break;
                    // PKVersion starts at 0 in every constructor path. int.Parse throws on bad
                    // text.
                    case "PKVersion":
                        m_nPKVersion = int.Parse(attribute.Value);
                        break;
                    case "ReleaseRelatedWOBySO":
                        m_ReleaseRelatedWOBySO = bool.Parse(attribute.Value);
                        break;
                    // The title text is copied verbatim. GetApplicationName returns it.
                    case "ApplicationName":
                        m_sApplicationTitle = attribute.Value;
                        break;
                    case "SecuritySetting":
                        m_bSecuritySetting = bool.Parse(attribute.Value);
                        break;
                    // UseRemoting also has a public setter, so the value loaded here is only the
                    // starting state.
                    case "UseRemoting":
                        m_bUseRemoting = bool.Parse(attribute.Value);
                        break;
                    // The port is parsed with int.Parse. Numbers outside the TCP port range are
                    // not rejected here.
                    case "RemotingTCPPort":
                        m_iRemotingTCPPort = int.Parse(attribute.Value);
                        break;
                    case "RemotingServerName":
                        m_sRemotingServerName = attribute.Value;
                        break;
                    case "RemotingIPAddress":
                        m_sRemotingIPAddress = attribute.Value;
                        break;
                    case "ShowTabCompleteOnSchedule":
                        m_bShowTabCompleteOnSchedule = bool.Parse(attribute.Value);
                        break;
                    case "ShowTabAllOnSchedule":
                        m_bShowTabAllOnSchedule = bool.Parse(attribute.Value);
                        break;
                    case "ErrorBeep":
                        m_bErrorBeep = bool.Parse(attribute.Value);
                        break;
                    case "CommandTimeOut":
                        try
                        {
                            m_iCommandTimeOut = int.Parse(attribute.Value);
                            // Zero is treated as "not set" and mapped back to the 90-second
                            // default. A negative number is kept as given. A value that does not
                            // parse leaves the previous setting in place because the exception is
                            // swallowed.
                            if (m_iCommandTimeOut == 0)
                                m_iCommandTimeOut = COMMAND_TIME_OUT;
                        }
                        catch
                        {
                        }
                        break;
                    case "AllowDuplicateShippingName":
                        m_bAllowDuplicateShippingName = bool.Parse(attribute.Value);
                        break;
                    case "UpdateLoadDateWhenLoading":
                        m_bUpdateLoadDateWhenLoading = bool.Parse(attribute.Value);
                        break;
                    case "AutoIncrementCreditMemo":
                        m_bAutoIncrementCreditMemo = bool.Parse(attribute.Value);
                        break;
                    case "ShipmentOverCapacity":
                        m_ShipmentOverCapacity = bool.Parse(attribute.Value);
                        break;
                    case "SkipCreateProductionRun":
                        m_bSkipCreateProductionRun = bool.Parse(attribute.Value);
                        break;
                    // The BnB view and vendor names are raw text and start empty.
                    case "BnBView":
                        m_sBnBView = attribute.Value;
                        break;
                    case "BnBVendor":
                        m_sBnBVendor = attribute.Value;
                        break;
                    case "ShowReportOnBelowReorderPoint":
                        bShowReportOnBelowReorderPoint = bool.Parse(attribute.Value);
                        break;
                    case "POBrarerelImage":
                        m_bPOBrarerelImage = bool.Parse(attribute.Value);
                        break;
                    case "CanRemoveWorkOrderOnShipmentClose":
                        m_bCanRemoveWorkOrderOnShipmentClose = bool.Parse(attribute.Value);
                        break;
                    case "CanAddViewFieldOnShippingView":
                        m_bCanAddViewFieldOnShippingView = bool.Parse(attribute.Value);
                        break;
                    case "CanModifyScheduleLinkReport":
                        m_bCanModifyScheduleLinkReport = bool.Parse(attribute.Value);
                        break;
                    case "ShowChooseReportOnScanLabel":
                        m_bShowChooseReportOnScanLabel = bool.Parse(attribute.Value);
                        break;
                    case "DefaultPrinter":
                        m_sDefaultPrinter = attribute.Value;
                        break;
                    case "ScanWithSP":
                        m_bScanWithSP = bool.Parse(attribute.Value);
                        break;
                    case "ShowToolCleanUpSO":
                        m_bShowToolCleanUpSO = bool.Parse(attribute.Value);
                        break;
                    case "SearchStyleWithVirtualListview":
                    case "SearchStyleWithVirtualListView":
                        // Both spellings of the attribute name are accepted. Only the exact value
                        // "2" loads the schedules module in the foreground. Any other value
                        // present, such as "1" or "", sets it to background. When the attribute is
                        // absent, the default of true from InitVariables stays.
                        SchedulesModuleLoadsDataInForeground = attribute.Value == "2";
                        break;
                    case "SchedulesModuleRowsPerPage":
                        // Only positive numbers are taken. Zero, negatives and unparseable text
                        // keep the 750-row default.
                        if (int.TryParse(attribute.Value, out number) && number > 0)
                            SchedulesModuleRowsPerPage = number;
                        break;
                    case "RowLockExpiration":
                        try
                        {
                            // Invariant culture means "0.5" is read the same on every machine
                            // locale. An unparseable value is swallowed and leaves the previous
                            // expiration, which is 0 unless set earlier.
                            m_fRowLockExpiration = double.Parse(attribute.Value, invariant);
                        }
                        catch
                        {
                        }
                        break;
                    // Starts true. Bare bool.Parse means only valid boolean text changes it, and
                    // anything else aborts the load.
                    case "RestrictDoubleSavingInvoices":
                        m_RestrictDoubleSavingInvoices = bool.Parse(attribute.Value);
                        break;
                    // No lower bound is applied, so 0 or a negative count from the file is stored
                    // as given. The same holds for the cache thresholds below.
                    case "BackgroundViewsRefreshInterval":
                        BackgroundViewsRefreshInterval = int.Parse(attribute.Value);
                        break;
                    case "MaxNumberOfBackgroundViewsSchedulesPending":
                        MaxNumberOfBackgroundViewsSchedulesPending = int.Parse(attribute.Value);
                        break;
                    case "MaxNumberOfBackgroundViewsSchedulesWIP":
                        MaxNumberOfBackgroundViewsSchedulesWIP = int.Parse(attribute.Value);
                        break;
                    case "MaxNumberOfBackgroundViewsPurchasing":
                        MaxNumberOfBackgroundViewsPurchasing = int.Parse(attribute.Value);
                        break;
                    case "MaxNumberOfBackgroundViewsShipping":
                        MaxNumberOfBackgroundViewsShipping = int.Parse(attribute.Value);
                        break;
                    case "MaxNumberOfBackgroundViewsManufacturing":
                        MaxNumberOfBackgroundViewsManufacturing = int.Parse(attribute.Value);
                        break;
                    case "ReduceCacheViewRefreshRateAfterIntervals":
                        ReduceCacheViewRefreshRateAfterIntervals = int.Parse(attribute.Value);
                        break;
                    case "RemoveCacheViewAfterIntervals":
                        RemoveCacheViewAfterIntervals = int.Parse(attribute.Value);
                        break;
                    case "RemoveCacheViewAfterMinutes":
                        RemoveCacheViewAfterMinutes = int.Parse(attribute.Value);
                        break;
                    case "SeparationMode":
                        // Any integer is cast straight to the enum, with no range check.
                        // Non-numeric text throws.
                        SeparationMode = (SeparationMode)int.Parse(attribute.Value);
                        break;
                    case "EnableIndexedViewToggle":
                        EnableIndexedViewToggle = bool.Parse(attribute.Value);
                        break;
                    // Performance-log upload settings are copied as raw text. None of them is
                    // checked for format, and an empty attribute clears the default.
                    case "PerformanceLogFTPHost":
                        PerformanceLogFTPHost = attribute.Value;
                        break;
                    case "PerformanceLogFTPUserName":
                        PerformanceLogFTPUserName = attribute.Value;
                        break;
                    case "PerformanceLogFTPPassword":
                        PerformanceLogFTPPassword = attribute.Value;
                        break;
                    case "PerformanceLogFTPSSHHostKeyFingerprint":
                        PerformanceLogFTPSSHHostKeyFingerprint = attribute.Value;
                        break;
                    case "PerformanceLogFTPFolder":
                        PerformanceLogFTPFolder = attribute.Value;
                        break;
                    // The port is the only one of the upload settings parsed as a number, so it is
                    // the only one that can abort the load. No range check is made.
                    case "PerformanceLogFTPPort":
                        PerformanceLogFTPPort = int.Parse(attribute.Value);
                        break;
                    case "InvoiceSalesTaxFromLineItemTax":
                        m_bInvoiceSalesTaxFromLineItemTax = bool.Parse(attribute.Value);
                        break;
                    case "RestrictIncompleteWOinScanning":
                        m_bRestrictIncompleteWOinScanning = bool.Parse(attribute.Value);
                        break;
                    case "UseInvoiceStartCounter":
                        m_bUseInvoiceStartCounter = bool.Parse(attribute.Value);
                        break;
                    case "GlassExportView":
                        m_bGlassExportView = bool.Parse(attribute.Value);
                        break;
                    // The lineal optimization customer is raw text, while the matching password is
                    // parsed as an integer and throws on non-numeric text.
                    case "LinealOptimizationCustomer":
                        m_sOptimCustomer = attribute.Value;
                        break;
                    case "LinealOptimizationPassword":
                        m_iOptimPassword = int.Parse(attribute.Value);
                        break;
                    case "HideScheduleListColors":
                        m_HideScheduleListColors = bool.Parse(attribute.Value);
                        break;
                    case "InvoiceExtraDataHeader":
                        m_sInvoiceExtraDataHeader = attribute.Value;
                        break;
                    case "InvoiceExtraChargesHeader":
                        m_sInvoiceExtraChargesHeader = attribute.Value;
                        break;
                    // The attribute name differs from the field name:
                    // DefaultRadioButtonCompleteShipment is stored in m_iDefaultRadioButton and
                    // read back through DefaultRadioButtonCompleteShipment.
                    case "DefaultRadioButtonCompleteShipment":
                        m_iDefaultRadioButton = int.Parse(attribute.Value);
                        break;
                    case "AllowGroupByWindowForScanLabel":
                        m_AllowGroupByWindowForScanLabel = bool.Parse(attribute.Value);
                        break;
                    case "MarkAllWOAsComplete":
                        m_MarkAllWOAsComplete = bool.Parse(attribute.Value);
                        break;
                    case "FlushReleaseAssembliesCount":
                        m_iFlushReleaseAssembliesCount = int.Parse(attribute.Value);
                        break;
                    case "BackgroundReleaseSchedules":
                        m_BackgroundReleaseSchedules = bool.Parse(attribute.Value);
                        break;
                    case "UseAttributesPKFiltering":
                        m_UseAttributesPKFiltering = bool.Parse(attribute.Value);
                        break;
                    case "RequireBackOrderReason":
                        m_RequireBackOrderReason = bool.Parse(attribute.Value);
                        break;
                    case "AlternateRowColor":
                        {
                            string rgb = attribute.Value;
                            // The same comma-split parse is used for the schedule list's alternate
                            // row color. For example, "225,255,255" gives the built-in default.
                            // Any malformed value throws and ends the load; it does not fall back
                            // to the default.
                            int red = Convert.ToInt32(rgb.Substring(0, rgb.IndexOf(",")));
                            rgb = rgb.Substring(rgb.IndexOf(",") + 1);
                            int green = Convert.ToInt32(rgb.Substring(0, rgb.IndexOf(",")));
                            rgb = rgb.Substring(rgb.IndexOf(",") + 1);
                            int blue = Convert.ToInt32(rgb);
                            m_AlternateRowColor = Color.FromArgb(red, green, blue);
                        }
                        break;
                    // Raw text. No check is made that the file exists.
                    case "HelpFilePath":
                        m_sHelpFilePath = attribute.Value;
                        break;
                    case "ShowReleaseWarnings":
                        // Convert.ToBoolean on a string behaves like bool.Parse for non-null text.
                        // An invalid value throws and ends the load, just as in the bool.Parse
                        // cases.
                        m_ShowReleaseWarnings = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ScanWorkorderCompleteByAssemblies":
                        m_ScanWorkorderCompleteByAssemblies = Convert.ToBoolean(attribute.Value);
                        break;
                    case "SendMessageForInProduction":
                        m_SendMessageForInProduction = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShowVarianceReasons":
                        m_ShowVarianceReasons = Convert.ToBoolean(attribute.Value);
                        break;
                    // An empty attribute gives an empty label. The Comment default survives only
                    // when the attribute is absent.
                    case "PurchaseOrderCommentLabel":
                        m_PurchaseOrderCommentLabel = attribute.Value;
                        break;
                    case "BackOrderedColor":
                        {
                            // The back-ordered color is parsed the same way. For example,
                            // "153,153,255" matches the built-in default. A malformed value
                            // throws.
                            string rgb = attribute.Value;
                            // Convert.ToInt32 allows spaces around each part, so 153, 153, 255
                            // parses the same as 153,153,255. A value with only one comma makes
                            // the second Substring call throw.
                            int red = Convert.ToInt32(rgb.Substring(0, rgb.IndexOf(",")));
                            rgb = rgb.Substring(rgb.IndexOf(",") + 1);
                            int green = Convert.ToInt32(rgb.Substring(0, rgb.IndexOf(",")));
                            rgb = rgb.Substring(rgb.IndexOf(",") + 1);
                            int blue = Convert.ToInt32(rgb);
                            m_BackOrderedColor = Color.FromArgb(red, green, blue);
                        }
                        break;
                    // The three purchase-order integration values are copied verbatim, with no
                    // check on their content.
                    case "PurchaseOrderIntegrationClass":
                        m_PurchaseOrderIntegrationClass = attribute.Value;
                        break;
                    case "PurchaseOrderIntegrationAssembly":
                        m_PurchaseOrderIntegrationAssembly = attribute.Value;
                        break;
                    case "PurchaseOrderIntegrationFilePath":
                        m_PurchaseOrderIntegrationFilePath = attribute.Value;
                        break;
                    case "InvoicePrintFilePath":
                        m_sInvoicePrintFilePath = attribute.Value;
                        break;
                    case "DashboardVirtualPath":
                        m_sDashboardVirtualPath = attribute.Value;
                        break;
                    // StartPage is stored as given. ShowStartPage below parses a boolean with
                    // Convert.ToBoolean, and nothing in this method links the two.
                    case "StartPage":
                        m_sStartPage = attribute.Value;
                        break;
                    case "ShowStartPage":
                        m_bShowStartPageModule = Convert.ToBoolean(attribute.Value);
                        break;
                    case "AllowSplitAssemblies":
                        m_AllowSplitAssemblies = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShowPurchaseOrderHoldDate":
                        m_ShowPurchaseOrderHoldDate = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PreventReleaseWithoutSpecialOrderPurchaseOrder":
                        m_PreventReleaseWithoutSpecialOrderPurchaseOrder = Convert.ToBoolean(attribute.Value);
                        break;
                    case "OptimizeCutListReport":
                        m_OptimizeCutListReport = Convert.ToBoolean(attribute.Value);
                        break;
                    case "OptimizeCutListReportNumberOfCarts":
                        // Only a positive cart count is taken. Otherwise the property keeps its
                        // CLR default of 0, since InitVariables sets no default for it.
                        if (int.TryParse(attribute.Value, out number) && number > 0)
                            OptimizeCutListReportNumberOfCarts = number;
                        break;
                    // Control characters are stripped. For example, an attribute written as A&#9;B
                    // arrives as A, tab, B and is stored as AB. A plain tab written inside the
                    // attribute is already a space after XML parsing. An empty attribute stays
                    // empty, and an absent one leaves the property null.
                    case "OptimizeCutListReportGroupingOptions":
                        OptimizeCutListReportGroupingOptions = attribute.Value;
                        if (!string.IsNullOrEmpty(OptimizeCutListReportGroupingOptions))
                            OptimizeCutListReportGroupingOptions = new string(OptimizeCutListReportGroupingOptions.Where(ch => !char.IsControl(ch)).ToArray());
                        break;
                    case "PartInstructionForOptimizePartsWithMultipleQty":
                        PartInstructionForOptimizePartsWithMultipleQty = attribute.Value;
                        break;
                    case "AllowInvoiceComplete":
                        m_AllowInvoiceComplete = Convert.ToBoolean(attribute.Value);
                        break;
                    // Convert.ToString returns the same text, so the 1,2,3 default is replaced
                    // verbatim. No check is made on the list's format.
                    case "SchedulerChangeStartDateOptions":
                        m_SchedulerChangeStartDateOptions = Convert.ToString(attribute.Value);
                        break;
                    case "EnableChangeStartWarning":
                        m_EnableChangeStartWarning = Convert.ToBoolean(attribute.Value);
                        break;
                    // Convert.ToInt32 throws on non-numeric text and ends the load. A negative
                    // buffer is kept as given.
                    case "ShipDateBufferDays":
                        m_ShipDateBufferDays = Convert.ToInt32(attribute.Value);
                        break;
                    case "CapacityCompareType":
                        // The compare type is stored upper-cased, so the file may use any case.
                        // Callers compare against upper-case text, such as the default "BOTH".
                        m_sCapacityCompareType = attribute.Value.ToString().ToUpper();
                        break;
                    case "ConfirmationProcess":
                        m_ConfirmationProcess = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PrintInvoiceReportByClient":
                        m_PrintInvoiceReportByClient = Convert.ToBoolean(attribute.Value);
                        break;
                    case "UseMultipleCurrencies":
                        m_UseMultipleCurrencies = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PurchaseOrderOutstandingFlag":
                        m_PurchaseOrderOutstandingFlag = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PromptPurchaseOrderOustandingWhenOverReceiving":
                    // Both the misspelt and the correct attribute name feed the same setting. If
                    // both are present, the later one in document order wins.
                    case "PromptPurchaseOrderOutstandingWhenOverReceiving":
                        m_PromptPurchaseOrderOutstandingWhenOverReceiving = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PurchasingWarningForOverReceiving":
                        m_PurchasingWarningForOverReceiving = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ReturnedGoods":
                        m_ReturnedGoods = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ReturnsRequireShipping":
                        ReturnsRequireShipping = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ContractAdjustments":
                        m_ContractAdjustments = Convert.ToBoolean(attribute.Value);
                        break;
                    case "BranchFiltering":
                        m_BranchFiltering = Convert.ToBoolean(attribute.Value);
                        break;
                    case "InternalShipments":
                        m_InternalShipments = Convert.ToBoolean(attribute.Value);
                        break;
                    case "SetWOLocationToShipmentLocation":
                        m_SetWOLocationToShipmentLocation = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShippingWarnOnInvalidLocation":
                        m_ShippingWarnOnInvalidLocation = Convert.ToBoolean(attribute.Value);
                        break;
                    // Each child element is stored under its element name with its InnerXml, which
                    // keeps markup and escapes. For example, a child Vendor holding A &amp; B is
                    // stored with key Vendor and value A &amp; B, not A & B.
                    case "PurchaseOrderIntegrations":
                        if (bool.Parse(attribute.Value))
                        {
                            foreach (XmlNode integrationNode in node.ChildNodes)
                                m_dcPOIntegrationDictionary.Add(integrationNode.Name, integrationNode.InnerXml);
                        }
                        break;
                    case "ShippingETAModule":
                        m_ShippingETAModule = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShippingETAEmailFaxReportID":
                        m_ShippingETAEmailFaxReportID = Convert.ToString(attribute.Value);
                        break;
                    // UseWorkCalendar also has a public setter, so the loaded value is only its
                    // starting state.
                    case "UseWorkCalendar":
                        m_UseWorkCalendar = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PromptPurchaseLotCreation":
                        m_bPromptPurchaseLotCreation = Convert.ToBoolean(attribute.Value);
                        break;
                    case "DropNumDescShippingManifest":
                        m_DropNumDescShippingManifest = Convert.ToBoolean(attribute.Value);
                        break;
                    case "DropNumDescPackingSlip":
                        m_DropNumDescPackingSlip = Convert.ToBoolean(attribute.Value);
                        break;
                    case "DropNumDescExceptionReport":
                        m_DropNumDescExceptionReport = Convert.ToBoolean(attribute.Value);
                        break;
                    case "DealerSystem":
                        // TryParse always writes its out argument. An unparseable value sets the
                        // field to false rather than keeping the previous value. The same holds
                        // for every case that passes a field directly as the out argument. For
                        // fields whose constructor default is true, such as AllowNegativeInvoice
                        // and the two AutoGenerateVendorPOIntegrationFile switches, a misspelt
                        // value in the file therefore turns them off.
                        bool.TryParse(attribute.Value, out m_DealerSystem);
                        break;
                    // Uses Convert.ToBoolean, not TryParse, so a bad value stops the load. The
                    // switches forced in Initialize depend on this property.
                    case "EnableDealerManufacturing":
                        EnableDealerManufacturing = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShowAutoGeneratedItemMasterField":
                        bool.TryParse(attribute.Value, out m_ShowAutoGeneratedItemMasterField);
                        break;
                    case "QuoteShippingAddressCustomField1Filter":
                        m_sQuoteShippingAddressCustomField1Filter = attribute.Value;
                        break;
                    case "DisplayBackorderQuantityInTracking":
                        m_DisplayBackorderQuantityInTracking = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShowSurtax":
                        m_ShowSurtax = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ScanToShipmentShowAllWorkOrders":
                        m_ScanToShipmentShowAllWorkOrders = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ScanToShipmentShowDetails":
                        m_ScanToShipmentShowDetails = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ScanToShipmentStatusColors":
                        if (bool.Parse(attribute.Value))
                        {
                            foreach (XmlNode statusNode in node.ChildNodes)
                            {
                                // Every child must carry a Color attribute; a child without one
                                // fails with a null reference. An empty or blank color skips that
                                // status, leaving it out of the dictionary. A repeated status
                                // element name makes Add throw.
                                string rgb = statusNode.Attributes["Color"].Value.Trim();
                                if (rgb.Length > 0)
                                {
                                    // The color is read as "red,green,blue" by cutting at
                                    // successive commas. For example, "153,153,255" gives 153, 153
                                    // and 255. Spaces around numbers are accepted by
                                    // Convert.ToInt32. A value with fewer than two commas makes
                                    // Substring throw. A component outside 0 to 255 makes
                                    // Color.FromArgb throw. A third comma leaves "b,x" for the
                                    // last conversion, which throws.
                                    int red = Convert.ToInt32(rgb.Substring(0, rgb.IndexOf(",")));
                                    rgb = rgb.Substring(rgb.IndexOf(",") + 1);
                                    int green = Convert.ToInt32(rgb.Substring(0, rgb.IndexOf(",")));
                                    rgb = rgb.Substring(rgb.IndexOf(",") + 1);
                                    int blue = Convert.ToInt32(rgb);
                                    // The key is the child element's name, compared ordinally and
                                    // case-sensitively by the dictionary's default comparer. For
                                    // example, Loaded and loaded would be two separate entries.
                                    m_ScanToShipmentStatusColors.Add(statusNode.Name, Color.FromArgb(red, green, blue));
                                }
                            }
                        }
                        break;
                    case "UseServiceQuotes":
                        m_bUseServiceQuotes = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ShowTouchTimes":
                        m_bShowTouchTimes = Convert.ToBoolean(attribute.Value);
                        break;
                    case "InvoiceServiceQuotesWhenAnyAppointmentComplete":
                        m_bInvoiceServiceQuotesWhenAnyAppointmentComplete = Convert.ToBoolean(attribute.Value);
                        break;
                    // Of these two service-order flags, InitVariables starts the first false and
                    // the second true. Both use Convert.ToBoolean and throw on bad text.
                    case "ServiceOrderManufacturedLinesAreShipped":
                        ServiceOrderManufacturedLinesAreShipped = Convert.ToBoolean(attribute.Value);
                        break;
                    case "InvoiceServiceQuotesWithResourceScheduling":
                        InvoiceServiceQuotesWithResourceScheduling = Convert.ToBoolean(attribute.Value);
                        break;
                    case "LoadBalancing":
                        m_bLoadBalancing = Convert.ToBoolean(attribute.Value);
                        break;
                    case "MultiSiteID":
                        m_sMultiSiteID = attribute.Value;
                        break;
                    case "SetPurchasedPartCommentAsLineItemComment":
                        m_SetPurchasedPartCommentAsLineItemComment = Convert.ToBoolean(attribute.Value);
                        break;
                    case "LandedCosts":
                        m_LandedCosts = Convert.ToBoolean(attribute.Value);
                        break;
                    case "QuoteShippingAddressLotFilter":
                        m_sQuoteShippingAddressLotFilter = attribute.Value;
                        break;
                    case "SendPurchaseOrderOnQuoteOrder":
                        bool.TryParse(attribute.Value, out m_SendPurchaseOrderOnQuoteOrder);
                        break;
                    case "PrintFaxInvoicesShowQuoteType":
                        m_PrintFaxInvoicesShowQuoteType = Convert.ToBoolean(attribute.Value);
                        break;
                    // The sort order is raw text, SalesOrderNumber by default. Nothing here checks
                    // the value.
                    case "PrintFaxInvoicesSortOrder":
                        m_sPrintFaxInvoicesSortOrder = attribute.Value;
                        break;
                    // ReturnDisplayName also has a public setter, so the loaded text is only its
                    // starting value.
                    case "ReturnDisplayName":
                        m_sReturnDisplayName = attribute.Value;
                        break;
                    case "MultiSite":
                        m_MultiSite = Convert.ToBoolean(attribute.Value);
                        break;
                    case "GroupGridHideGroupBox":
                        m_bGroupGridHideGroupBox = Convert.ToBoolean(attribute.Value);
                        break;
                    case "GroupGridCollapseGroupsWhileLoading":
                        m_bGroupGridCollapseGroupsWhileLoading = Convert.ToBoolean(attribute.Value);
                        break;
                    case "PreventPrintingShippingPaperworkWhenPrinted":
                        bool.TryParse(attribute.Value, out m_PreventPrintingShippingPaperworkWhenPrinted);
                        break;
                    case "PurchaseOrderSearchDefaultPrintOption":
                        // When parsing fails, TryParse leaves number at 0, so the option becomes
                        // whatever member has value 0. The cast does not check that the number
                        // names a defined member.
                        int.TryParse(attribute.Value, out number);
                        m_ePurchaseOrderSearchDefaultPrintOption = (PurchaseOrderSearchPrintType)number;
                        break;
                    case "SendShipDateCommunication":
                        bool.TryParse(attribute.Value, out m_SendShipDateCommunication);
                        break;
                    // The text is stored as given. No token in it is replaced during loading.
                    case "ShipDateCommunicationEmailHeader":
                        m_sShipDateCommunicationEmailHeader = attribute.Value.ToString();
                        break;
                    // Minimum redate days and the redate reason ID both use Convert.ToInt32, which
                    // throws on bad text. Negative numbers are kept.
                    case "MinimumRedateDays":
                        m_iMinimumRedateDays = Convert.ToInt32(attribute.Value);
                        break;
                    case "ManufacturingModuleShowCheckBoxes":
                        m_bManufacturingModuleShowCheckBoxes = Convert.ToBoolean(attribute.Value);
                        break;
                    case "RedateBackorderReasonID":
                        m_sRedateBackorderReasonID = Convert.ToInt32(attribute.Value);
                        break;
                    case "VendorDiscounts":
                        bool.TryParse(attribute.Value, out m_VendorDiscounts);
                        break;
                    case "DisallowAddingToCashDeposits":
                        bool.TryParse(attribute.Value, out m_bDisallowAddingToCashDeposits);
                        break;
                    case "EnableLinkedParts":
                        bool.TryParse(attribute.Value, out m_EnableLinkedParts);
                        break;
                    // An empty value replaces the Linked Parts default with an empty string.
                    case "LinkedPartsDisplayName":
                        m_sLinkedPartsDisplayName = attribute.Value.ToString();
                        break;
                    // InitVariables sets no default for ShowItemGroupIntegrationFields, so it is
                    // false when absent. Bad text throws.
                    case "ShowItemGroupIntegrationFields":
                        ShowItemGroupIntegrationFields = Convert.ToBoolean(attribute.Value);
                        break;
                    case "EnableAdvancedLotControl":
                        bool.TryParse(attribute.Value, out m_EnableAdvancedLotControl);
                        break;
                    case "FilterPrintInvoicesByInvoiceMethod":
                        bool.TryParse(attribute.Value, out m_FilterPrintInvoicesByInvoiceMethod);
                        break;
                    case "TrackPointMassMaintenanceFileLocation":
                        m_sTrackPointMassMaintenanceFileLocation = attribute.Value;
                        break;
                    case "TrackPointMassMaintenance":
                        bool.TryParse(attribute.Value, out m_TrackPointMassMaintenance);
                        break;
                    case "AlwaysClosePOOnScan":
                        bool.TryParse(attribute.Value, out m_AlwaysClosePOOnScan);
                        break;
                    case "AddPOVarianceOnScan":
                        bool.TryParse(attribute.Value, out m_AddPOVarianceOnScan);
                        break;
                    // The three variance reason IDs have no defaults and read as 0 when absent.
                    // Convert.ToInt32 throws on bad text.
                    case "DefaultScanOverReceivedVarianceReasonID":
                        m_sDefaultScanOverReceivedVarianceReasonID = Convert.ToInt32(attribute.Value);
                        break;
                    case "DefaultScanUnderReceivedVarianceReasonID":
                        m_sDefaultScanUnderReceivedVarianceReasonID = Convert.ToInt32(attribute.Value);
                        break;
                    case "DefaultScanUnReceivedVarianceReasonID":
                        m_sDefaultScanUnReceivedVarianceReasonID = Convert.ToInt32(attribute.Value);
                        break;
                    case "ScanReceiveNewPOInput":
                        m_sScanReceiveNewPOInput = attribute.Value.ToString();
                        break;
                    case "RelatedChildScheduleCompletionBehavior":
                        // ToLower uses the current culture, and the comparisons below are then
                        // exact.
                        value = attribute.Value.ToString().ToLower();
                        // Matching ignores case, and only "none" and "prompt" are recognised. Any
                        // other text leaves the PromptForNone value set by the constructor.
                        if (value == "none")
                            m_eRelatedChildScheduleCompletionBehavior = RelatedChildScheduleCompletionBehaviors.None;
                        else if (value == "prompt")
                            m_eRelatedChildScheduleCompletionBehavior = RelatedChildScheduleCompletionBehaviors.Prompt;
                        break;
                    case "EnablePurchaseOrderReceivingThresholds":
                        bool.TryParse(attribute.Value, out m_EnablePurchaseOrderReceivingThresholds);
                        break;
                    // The attribute name POApprovalTiers differs from the field
                    // m_EnablePOApprovalTiers and from the property EnablePOApprovalTiers.
                    case "POApprovalTiers":
                        bool.TryParse(attribute.Value, out m_EnablePOApprovalTiers);
                        break;
                    case "DisablePrintPOWithoutApproval":
                        // Parsing into a local and assigning only on success keeps the default of
                        // true when the value is unreadable. This is the opposite of the cases
                        // that pass the field itself as the out argument.
                        if (bool.TryParse(attribute.Value, out flag))
                            DisablePrintPOWithoutApproval = flag;
                        break;
                    case "AutoGenerateVendorPOIntegrationFile":
                        bool.TryParse(attribute.Value, out m_AutoGenerateVendorPOIntegrationFile);
                        break;
                    case "AutoGenerateVendorPOIntegrationFileOnSend":
                        bool.TryParse(attribute.Value, out m_AutoGenerateVendorPOIntegrationFileOnSend);
                        break;
                    case "HideQuantitiesOnInvAdjustmentScanForm":
                        HideQuantitiesOnInvAdjustmentScanForm = Convert.ToBoolean(attribute.Value);
                        break;
                    // The default scan reason starts as empty text and is replaced verbatim, empty
                    // values included.
                    case "DefaultInventoryAdjustmentScanReason":
                        DefaultInventoryAdjustmentScanReason = attribute.Value;
                        break;
                    case "ScanFormDelimiter":
                        ScanFormDelimiter = attribute.Value;
                        break;
                    case "InventoryTransferRequest":
                        m_InventoryTransferRequest = Convert.ToBoolean(attribute.Value);
                        break;
                    // EnableReplacementParts has a public setter and no default in InitVariables.
                    // It is false unless the file or a caller sets it.
                    case "EnableReplacementParts":
                        EnableReplacementParts = Convert.ToBoolean(attribute.Value);
                        break;
                    // Bare bool.Parse, unlike most cases nearby, so a bad value ends the load
                    // instead of being ignored or clearing the flag.
                    case "PurchaseOrderSentOnPrint":
                        m_PurchaseOrderSentOnPrint = bool.Parse(attribute.Value);
                        break;
                    case "AllowNegativeInvoice":
                        bool.TryParse(attribute.Value, out m_AllowNegativeInvoice);
                        break;
                    case "ParadigmPlusPartsConnectionString":
                        m_sParadigmPlusPartsConnectionString = attribute.Value;
                        break;
                    case "UseCustomerPriceForInvoicing":
                        bool.TryParse(attribute.Value, out m_bUseCustomerPriceForInvoicing);
                        break;
                    case "StartDateAutoOverRide":
                        bool.TryParse(attribute.Value, out m_StartDateAutoOverRide);
                        break;
                    case "InvMgmtCreatePurchaseOrdersForItemsWithPurchaseQty":
                        bool.TryParse(attribute.Value, out m_InvMgmtCreatePurchaseOrdersForItemsWithPurchaseQty);
                        break;
                    // Starts false by CLR default. Convert.ToBoolean throws on bad text.
                    case "AutoConfirmInventoryTransfer":
                        AutoConfirmInventoryTransfer = Convert.ToBoolean(attribute.Value);
                        break;
                    case "SharedAppFolderForTerminalServices":
                        bool.TryParse(attribute.Value, out m_bSharedAppFolderForTerminalServices);
                        break;
                    case "ForceTerminalSessionForTesting":
                        // This writes straight into a public static field of TerminalServer. It
                        // therefore affects every user of that class in the process. A value that
                        // does not parse sets the field to false.
                        bool.TryParse(attribute.Value, out TormeVex.TerminalServer.TerminalServer.ForceTerminalSessionForTesting);
                        break;
                    case "LocationScanningPrefix":
                        LocationScanningPrefix = attribute.Value;
                        break;
                    case "SubLocationScanningPrefix":
                        SubLocationScanningPrefix = attribute.Value;
                        break;
                    case "SalesOrderScanningPrefix":
                        SalesOrderScanningPrefix = attribute.Value;
                        break;
                    // BinCartAreInts also has a public setter, so the loaded value is only its
                    // starting state.
                    case "BinCartAreInts":
                        BinCartAreInts = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ClearPurchaseOrderIntegrationDataOnUpdate":
                        ClearPurchaseOrderIntegrationDataOnUpdate = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ClearPurchasedPartsGroupsIntegrationDataOnUpdate":
                        if (bool.TryParse(attribute.Value, out flag))
                            ClearPurchasedPartsGroupsIntegrationDataOnUpdate = flag;
                        break;
                    case "RequireBackOrderReasonForPlannedShipments":
                        bool.TryParse(attribute.Value, out m_bRequireBackOrderReasonForPlannedShipments);
                        break;
                    case "AdjustPOInventoryForNonPerpetualAsPerpetual":
                        m_AdjustPOInventoryForNonPerpetualAsPerpetual = Convert.ToBoolean(attribute.Value);
                        break;
                    case "ViewValueNotFoundText":
                        m_sViewValueNotFoundText = attribute.Value;
                        break;
                    case "ScanAssemblyToShipmentLoadChildAssembliesVisibility":
                        // The fallback passed here is Visible, while InitVariables starts from
                        // Hidden. An attribute that is present but unrecognised therefore gives a
                        // different result from an absent attribute.
                        ScanAssemblyToShipmentLoadChildAssembliesVisibility = EnumHelpers.SafeParse<ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues>(attribute.Value, ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues.Visible);
                        break;
                    case "ScanAssemblyToShipmentLoadChildDefault":
                        // The fallback here is Unchecked, which matches the InitVariables default,
                        // so present-but-invalid and absent give the same result.
                        ScanAssemblyToShipmentLoadChildDefault = EnumHelpers.SafeParse<ScanAssemblyToShipmentLoadChildDefaultValues>(attribute.Value, ScanAssemblyToShipmentLoadChildDefaultValues.Unchecked);
                        break;
                    case "CombineInternalRequisitionPartsIntoSinglePurchaseOrder":
                        if (bool.TryParse(attribute.Value, out flag))
                            CombineInternalRequisitionPartsIntoSinglePurchaseOrder = flag;
                        break;
                    case "PreventChangingQuantityInMassMaintenance":
                        if (bool.TryParse(attribute.Value, out flag))
                            PreventChangingQuantityInMassMaintenance = flag;
                        break;
                    // Both data-source paths are raw text, empty by default, and both properties
                    // have public setters.
                    case "ReportDataSourcePath":
                        ReportDataSourcePath = attribute.Value;
                        break;
                    case "MachineIntegrationDataSourcePath":
                        MachineIntegrationDataSourcePath = attribute.Value;
                        break;
                    // Keeps its false default on unreadable text. Callers can change it later
                    // through the public setter.
                    case "UseProductionSequencing":
                        if (bool.TryParse(attribute.Value, out flag))
                            UseProductionSequencing = flag;
                        break;
                    case "MaxNumberOfDatesToCheckForValidStartDates":
                        {
                            // The initial 60 is overwritten by TryParse either way. The property
                            // is assigned only on success, so its default of 60 from InitVariables
                            // stays when the text is unreadable. Zero and negatives are accepted.
                            int maxDates = 60;
                            if (int.TryParse(attribute.Value, out maxDates))
                                MaxNumberOfDatesToCheckForValidStartDates = maxDates;
                        }
                        break;
                    // Customizer assembly and class names are raw text, empty by default, and are
                    // not checked here.
                    case "ViewFieldCustomizerAssembly":
                        ViewFieldCustomizerAssembly = attribute.Value;
                        break;
                    case "ViewFieldCustomizerClass":
                        ViewFieldCustomizerClass = attribute.Value;
                        break;
                    // InitVariables sets no default for ShowCapacityTab, so it is false when
                    // absent or unreadable.
                    case "ShowCapacityTab":
                        if (bool.TryParse(attribute.Value, out flag))
                            m_bShowCapacityTab = flag;
                        break;
                    case "EnableShipmentCompletionReports":
                        if (bool.TryParse(attribute.Value, out flag))
                            EnableShipmentCompletionReports = flag;
                        break;
                    case "SendShippingCompletionReportSubject":
                        SendShippingCompletionReportSubject = attribute.Value;
                        break;
                    case "SendShippingCompletionReportToEmailID":
                        SendShippingCompletionReportToEmailID = attribute.Value;
                        break;
                    case "InventoryReportAssembly":
                        m_sInventoryReportAssembly = attribute.Value;
                        break;
                    case "InventoryReportClass":
                        m_sInventoryReportClass = attribute.Value;
                        break;
                    // The rework flag and reason code keep their previous values when the text is
                    // unreadable. The reason code has no default and reads 0 when absent.
                    case "EnableReworkOfInvoicedAndShippedWorkOrders":
                        if (bool.TryParse(attribute.Value, out flag))
                            EnableReworkOfInvoicedAndShippedWorkOrders = flag;
                        break;
                    case "DefaultReworkReasonCodeID":
                        if (int.TryParse(attribute.Value, out number))
                            DefaultReworkReasonCodeID = number;
                        break;
                    case "ActiveReportsTimeout":
                        // Unlike the print timeout above, any integer is accepted here, including
                        // zero and negatives.
                        if (int.TryParse(attribute.Value, out number))
                            ActiveReportsTimeout = number;
                        break;
                    case "QuoteHeaderCacheTimeout":
                        // This writes a shared static in CacheConstants, so it changes the sliding
                        // expiration for the whole process, not just for this instance. The value
                        // is read as minutes: for example, "20" gives a 20-minute window. Zero and
                        // negative numbers are not filtered out.
                        if (int.TryParse(attribute.Value, out number))
                            CacheConstants.DEFAULT_SLIDING_EXPIRATION = TimeSpan.FromMinutes(number);
                        break;
                    // Keeps its false default on unreadable text.
                    case "PreventLoadForCreditHold":
                        if (bool.TryParse(attribute.Value, out flag))
                            PreventLoadForCreditHold = flag;
                        break;
                    // The attribute must be spelled exactly as in this case label,
                    // DoNotMarkWorkOrdersCompleteWhenBackOrddersExist, or the switch skips it.
                    case "DoNotMarkWorkOrdersCompleteWhenBackOrddersExist":
                        if (bool.TryParse(attribute.Value, out flag))
                            DoNotMarkWorkOrdersCompleteWhenBackOrddersExist = flag;
                        break;
                    case "DoNotConsiderShippedAssembliesInvoiceable":
                        if (bool.TryParse(attribute.Value, out flag))
                            DoNotConsiderShippedAssembliesInvoiceable = flag;
                        break;
                    case "InventoryForecastGroupSize":
                        // Only a positive group size is taken, so a forecast group can never be
                        // sized 0. The default of 10 stays otherwise.
                        if (int.TryParse(attribute.Value, out number) && number > 0)
                            InventoryForecastGroupSize = number;
                        break;
                    case "IsReasonRequiredOnWOPlanDate":
                        if (bool.TryParse(attribute.Value, out flag))
                            m_bIsReasonRequiredOnWOPlanDate = flag;
                        break;
                    case "ProofOfDeliveryInvoicingDelay":
                        // Only positive delays are taken. Zero or a negative value in the file
                        // leaves the default of 0, so an explicit 0 and an absent attribute behave
                        // the same.
                        if (int.TryParse(attribute.Value, out number) && number > 0)
                            ProofOfDeliveryInvoicingDelay = number;
                        break;
                    case "AllowNewInvoiceCalculatedProportionally":
                        if (bool.TryParse(attribute.Value, out flag))
                            m_bAllowNewInvoiceCalculatedProportionally = flag;
                        break;
                    // Both flat-instruction flags start false by CLR default and keep that value
                    // on unreadable text.
                    case "UseFlatAssemblyInstructionsForViews":
                        if (bool.TryParse(attribute.Value, out flag))
                            UseFlatAssemblyInstructionsForViews = flag;
                        break;
                    case "UseFlatPartInstructionsForViews":
                        if (bool.TryParse(attribute.Value, out flag))
                            UseFlatPartInstructionsForViews = flag;
                        break;
                    case "LogStartDateCalculation":
                        if (bool.TryParse(attribute.Value, out flag))
                            LogStartDateCalculation = flag;
                        break;
                    case "ProgrammingPointAssembly":
                        // An empty value keeps the built-in assembly name from the constructor, so
                        // the programming-point type can never be blanked from the file. The class
                        // name below follows the same rule.
                        if (!string.IsNullOrEmpty(attribute.Value))
                            m_sProgrammingPointAssembly = attribute.Value;
                        break;
                    case "ProgrammingPointClass":
                        if (!string.IsNullOrEmpty(attribute.Value))
                            m_sProgrammingPointClass = attribute.Value;
                        break;
                    // Any integer is accepted, including zero and negatives. The property is 0
                    // when the attribute is absent.
                    case "DeliveryNotesNumber":
                        if (int.TryParse(attribute.Value, out number))
                            DeliveryNotesNumber = number;
                        break;
                    case "PrintReportTimeout":
                        // Only positive timeouts are taken. The 30000 default stays for zero,
                        // negative or unreadable values.
                        if (int.TryParse(attribute.Value, out number) && number > 0)
                            PrintActiveReportTimeout = number;
                        break;
                    case "PrintReportTimeoutNumberOfPages":
                        // Only positive page counts are taken. The default of 0 stays otherwise.
                        if (int.TryParse(attribute.Value, out number) && number > 0)
                            PrintReportTimeoutNumberOfPages = number;
                        break;
                    case "SkipPurchaseOrderEDIFileDialog":
                        if (bool.TryParse(attribute.Value, out flag))
                            SkipPurchaseOrderEDIFileDialog = flag;
                        break;
                    // Storage account and container names are raw text and stay null when absent.
                    case "ShipmentAttachmentAzureStorageAccount":
                        ShipmentAttachmentAzureStorageAccount = attribute.Value;
                        break;
                    case "ShipmentAttachmentAzureContainer":
                        ShipmentAttachmentAzureContainer = attribute.Value;
                        break;
                    case "CollectHistoricalPurchaseOrderInformation":
                        if (bool.TryParse(attribute.Value, out flag))
                            CollectHistoricalPurchaseOrderInformation = flag;
                        break;
                    case "NegativeQtyInventoryAdjustmentAlertType":
                        // A value that fails to parse falls back to None, which is also the enum
                        // result when the attribute is absent, since no other default is set.
                        NegativeQtyInventoryAdjustmentAlertType = EnumHelpers.SafeParse<NegativeQtyInventoryAdjustmentAlertType>(attribute.Value, NegativeQtyInventoryAdjustmentAlertType.None);
                        break;
                    case "SendShippingCompletionReportOnLoading":
                        if (bool.TryParse(attribute.Value, out flag))
                            SendShippingCompletionReportOnLoading = flag;
                        break;
                    // Keeps false on unreadable text. The property has only a getter, so the file
                    // is the only source for it.
                    case "RestrictBinLocationToSubLocations":
                        if (bool.TryParse(attribute.Value, out flag))
                            m_bRestrictBinLocationToSubLocations = flag;
                        break;
                    // This flag and the paperless-print flag below start false and keep it on
                    // unreadable text.
                    case "KeepExistingStartDatesOnBatch":
                        if (bool.TryParse(attribute.Value, out flag))
                            KeepExistingStartDatesOnBatch = flag;
                        break;
                    case "PaperlessPrintForAllIncompleteWorkstations":
                        if (bool.TryParse(attribute.Value, out flag))
                            PaperlessPrintForAllIncompleteWorkstations = flag;
                        break;
                    case "MinWorkOrderStatusToAllowScanComplete":
                        {
                            ScheduledStatus status;
                            // The parse ignores case, so "released" and "Released" both match.
                            // Enum.TryParse also accepts numeric strings, including numbers with
                            // no named member. On failure, the Released default stays.
                            if (Enum.TryParse<ScheduledStatus>(attribute.Value, true, out status))
                                MinWorkOrderStatusToAllowScanComplete = status;
                        }
                        break;
                    case "LockLineOnBomEdit":
                        if (bool.TryParse(attribute.Value, out flag))
                            LockLineOnBomEdit = flag;
                        break;
                    case "PurchaseOrderLineDescriptionHierarchy":
                        value = attribute.Value;
                        // The pattern accepts only a five-character permutation of the digits 1 to
                        // 5, each used once. "31245" is accepted. "11234" is rejected because the
                        // lookahead finds a repeated character. "1234" and "123456" are rejected
                        // on length. Any rejected or empty value, including a value present but
                        // invalid, resets the hierarchy to "12345". The property keeps its CLR
                        // default of null only when the attribute is absent from the file.
                        if (!string.IsNullOrEmpty(value) && Regex.IsMatch(value, "^(?!.*(.).*\\1)[1-5]{5}$"))
                            PurchaseOrderLineDescriptionHierarchy = attribute.Value;
                        else
                            PurchaseOrderLineDescriptionHierarchy = "12345";
                        break;
                }
            }

            // Always true at this point, because only the LoadXML branch above returns false.
            return processChildren;
        }

        #endregion
        #region Functions
        #region Inventory Report

        /// <summary>
        /// Both inventory-report properties are getter-only. Their values come from the constructor
        /// defaults or the file and cannot change afterwards.
        /// </summary>
        public string InventoryReportAssembly { get { return m_sInventoryReportAssembly; } }
        public string InventoryReportClass { get { return m_sInventoryReportClass; } }

        #endregion
        #region ProgrammingPoint

        /// <summary>
        /// Never empty after loading, because the constructors set non-empty defaults and their
        /// cases ignore empty attribute values.
        /// </summary>
        public string ProgrammingPointAssembly { get { return m_sProgrammingPointAssembly; } }
        public string ProgrammingPointClass { get { return m_sProgrammingPointClass; } }

		#endregion

		#region Terminal Server Experience

		/// <summary>
		/// False unless the file holds a readable true. An unreadable value clears it, because
		/// TryParse writes straight into the field.
		/// </summary>
		public bool SharedAppFolderForTerminalServices { get { return m_bSharedAppFolderForTerminalServices; } }

        #endregion

        public bool RequireBackOrderReasonForPlannedShipments{ get { return m_bRequireBackOrderReasonForPlannedShipments; } }

        public bool AdjustPOInventoryForNonPerpetualAsPerpetual { get { return m_AdjustPOInventoryForNonPerpetualAsPerpetual; } }
        public string ViewValueNotFoundText { get { return m_sViewValueNotFoundText; } }

        public bool ShowCapacityTab { get { return m_bShowCapacityTab; } }

        #region Misc
        public bool InvMgmtCreatePurchaseOrdersForItemsWithPurchaseQty { get { return m_InvMgmtCreatePurchaseOrdersForItemsWithPurchaseQty; } }
        public string ParadigmPlusPartsConnectionString { get { return m_sParadigmPlusPartsConnectionString; } }
        public bool InventoryTransferRequest { get { return m_InventoryTransferRequest; } }
        public bool AllowNegativeInvoice { get { return m_AllowNegativeInvoice; } }
        public bool AutoGenerateVendorPOIntegrationFileOnSend { get { return m_AutoGenerateVendorPOIntegrationFileOnSend; } }
        public bool AutoGenerateVendorPOIntegrationFile { get { return m_AutoGenerateVendorPOIntegrationFile; } }
        public bool EnablePurchaseOrderReceivingThresholds { get { return m_EnablePurchaseOrderReceivingThresholds; } }
        public bool EnablePOApprovalTiers { get { return m_EnablePOApprovalTiers; } }
        public bool DisablePrintPOWithoutApproval { get; private set; }
        public RelatedChildScheduleCompletionBehaviors RelatedChildScheduleCompletionBehavior { get { return m_eRelatedChildScheduleCompletionBehavior; } }
        public bool AlwaysClosePOOnScan { get { return m_AlwaysClosePOOnScan; } }
        public bool AddPOVarianceOnScan { get { return m_AddPOVarianceOnScan; } }
        public bool TrackPointMassMaintenance { get { return m_TrackPointMassMaintenance; } }
        public string TrackPointMassMaintenanceFileLocation { get { return m_sTrackPointMassMaintenanceFileLocation; } }

        public int DefaultScanOverReceivedVarianceReasonID { get { return m_sDefaultScanOverReceivedVarianceReasonID; } }
        public int DefaultScanUnderReceivedVarianceReasonID { get { return m_sDefaultScanUnderReceivedVarianceReasonID; } }
        public int DefaultScanUnReceivedVarianceReasonID { get { return m_sDefaultScanUnReceivedVarianceReasonID; } }
        public string ScanReceiveNewPOInput { get { return m_sScanReceiveNewPOInput; } }
        
        public bool FilterPrintInvoicesByInvoiceMethod { get { return m_FilterPrintInvoicesByInvoiceMethod; } }
        public bool EnableAdvancedLotControl { get { return m_EnableAdvancedLotControl; } }
        public bool DisallowAddingToCashDeposits { get { return m_bDisallowAddingToCashDeposits; } }
        public bool EnableLinkedParts { get { return m_EnableLinkedParts; } }
        public string LinkedPartsDisplayName { get { return m_sLinkedPartsDisplayName; } }
        public bool VendorDiscounts { get { return m_VendorDiscounts; } }

        public bool SendShipDateCommunication { get { return m_SendShipDateCommunication; } }
        public string ShipDateCommunicationEmailHeader { get { return m_sShipDateCommunicationEmailHeader; } }
       
        public PurchaseOrderSearchPrintType PurchaseOrderSearchDefaultPrintOption { get { return m_ePurchaseOrderSearchDefaultPrintOption; } }
        public bool PreventPrintingShippingPaperworkWhenPrinted { get { return m_PreventPrintingShippingPaperworkWhenPrinted; } }
        public bool SendPurchaseOrderOnQuoteOrder { get { return m_SendPurchaseOrderOnQuoteOrder; } }
        public bool GroupGridHideGroupBox { get { return m_bGroupGridHideGroupBox; } }
        public bool GroupGridCollapseGroupsWhileLoading { get { return m_bGroupGridCollapseGroupsWhileLoading; } }
        public string BoneyardItemMasterCodePrefix { get { return m_sBoneyardItemMasterCodePrefix; } }
        public string QuoteShippingAddressLotFilter { get { return m_sQuoteShippingAddressLotFilter; } }
        public bool SetPurchasedPartCommentAsLineItemComment { get { return m_SetPurchasedPartCommentAsLineItemComment; } }
        public bool Boneyard { get { return m_Boneyard; } }
        /// <summary>
        /// This returns the dealer flag, not the value parsed from
        /// ShowAutoGeneratedItemMasterField. That attribute is read into its field, but the field
        /// is never returned.
        /// </summary>
        public bool ShowAutoGeneratedItemMasterField { get { return DealerSystem; } }
        public bool ShowSurtax { get { return m_ShowSurtax; } }
        public string QuoteShippingAddressCustomField1Filter { get { return m_sQuoteShippingAddressCustomField1Filter; } }
        /// <summary>
        /// The dealer flag, read with TryParse. It also feeds UseCustomerPriceForInvoicing.
        /// </summary>
        public bool DealerSystem { get { return m_DealerSystem; } }
        /// <summary>
        /// A dealer system always invoices at customer price, whatever UseCustomerPriceForInvoicing
        /// says in the file.
        /// </summary>
        public bool UseCustomerPriceForInvoicing { get { return m_DealerSystem || m_bUseCustomerPriceForInvoicing;} }
        /// <summary>
        /// Public get and set. The load writes it with Convert.ToBoolean, and Initialize reads it
        /// once, right after the tree walk.
        /// </summary>
        public bool EnableDealerManufacturing { get; set; }
        public bool InternalShipments { get { return m_InternalShipments; } }
        public bool SetWOLocationToShipmentLocation { get { return m_SetWOLocationToShipmentLocation; } }
        public bool ShippingWarnOnInvalidLocation { get { return m_ShippingWarnOnInvalidLocation; } }
        /// <summary>
        /// The private setter exists so that the dealer-manufacturing block in Initialize can force
        /// branch filtering on.
        /// </summary>
        public bool BranchFiltering { get { return m_BranchFiltering; } private set { m_BranchFiltering = value; } }

        public bool UseWorkCalendar { get { return m_UseWorkCalendar; } set { m_UseWorkCalendar = value; } }
        public bool ReturnedGoods { get { return m_ReturnedGoods; } }
        public bool ReturnsRequireShipping { get; private set; }
        public bool AllowInvoiceComplete { get { return m_AllowInvoiceComplete; } }
        public bool OptimizeCutListReport { get { return m_OptimizeCutListReport; } }
        public int OptimizeCutListReportNumberOfCarts { get; private set; }
        public string OptimizeCutListReportGroupingOptions { get; private set; }
        public string PartInstructionForOptimizePartsWithMultipleQty { get; private set; }
        public string SchedulerChangeStartDateOptions { get { return m_SchedulerChangeStartDateOptions; } }
        public bool EnableChangeStartWarning { get { return m_EnableChangeStartWarning; } }
        public int ShipDateBufferDays { get { return m_ShipDateBufferDays; } }
        public bool AllowSplitAssemblies { get { return m_AllowSplitAssemblies; } }
        public bool ShowPurchaseOrderHoldDate { get { return m_ShowPurchaseOrderHoldDate; } }
        public bool PreventReleaseWithoutSpecialOrderPurchaseOrder { get { return m_PreventReleaseWithoutSpecialOrderPurchaseOrder; } }
        public string InvoicePrintFilePath { get { return m_sInvoicePrintFilePath; } }
        public string DashboardVirtualPath { get { return m_sDashboardVirtualPath; } }
        public string StartPage { get { return m_sStartPage; } }
        public bool ShowStartPage { get { return m_bShowStartPageModule; } }
        public Color BackOrderedColor { get { return m_BackOrderedColor; } }
        public bool ShowVarianceReasons { get { return m_ShowVarianceReasons; } }
        public string PurchaseOrderCommentLabel { get { return m_PurchaseOrderCommentLabel; } }
        public string PurchaseOrderIntegrationClass { get { return m_PurchaseOrderIntegrationClass; } }
        public string PurchaseOrderIntegrationAssembly { get { return m_PurchaseOrderIntegrationAssembly; } }
        public string PurchaseOrderIntegrationFilePath { get { return m_PurchaseOrderIntegrationFilePath; } }
        public bool SendMessageForInProduction { get { return m_SendMessageForInProduction; } }
        public Color AlternateRowColor { get { return m_AlternateRowColor; } }
        public string HelpFilePath { get { return m_sHelpFilePath; } }
        public bool ShowReleaseWarnings { get { return m_ShowReleaseWarnings; } }
        public bool ScanWorkorderCompleteByAssemblies { get { return m_ScanWorkorderCompleteByAssemblies; } }
        public bool SchedulesModuleLoadsDataInForeground { get; private set; }
        /// <summary>
        /// Always positive: the default is 750, and the loader accepts only numbers above zero.
        /// </summary>
        public int SchedulesModuleRowsPerPage { get; private set; }
        public int BackgroundViewsRefreshInterval { get; private set; }
        /// <summary>
        /// These limits have public setters. Callers may change them after loading, but a clone
        /// returns to the file's values.
        /// </summary>
        public int MaxNumberOfBackgroundViewsSchedulesPending { get; set; }
        public int MaxNumberOfBackgroundViewsSchedulesWIP { get; set; }
        public int MaxNumberOfBackgroundViewsPurchasing { get; set; }
        public int MaxNumberOfBackgroundViewsShipping { get; set; }
        public int MaxNumberOfBackgroundViewsManufacturing { get; set; }
        /// <summary>
        /// Built in InitVariables from the assembly location. No attribute in the file sets it, but
        /// the public setter lets callers replace it.
        /// </summary>
        public string LocalCacheDBConnectionstring { get; set; }
        public int ReduceCacheViewRefreshRateAfterIntervals { get; private set; }
        public int RemoveCacheViewAfterIntervals { get; private set; }
        public int RemoveCacheViewAfterMinutes { get; private set; }
        public string PerformanceLogFTPHost { get; set; }
        public string PerformanceLogFTPUserName { get; set; }
        public string PerformanceLogFTPPassword { get; set; }
        public string PerformanceLogFTPSSHHostKeyFingerprint { get; set; }
        public string PerformanceLogFTPFolder { get; set; }
        public int PerformanceLogFTPPort { get; private set; }

        public SeparationMode SeparationMode { get; private set; }
        public bool ScanWithSP { get { return m_bScanWithSP; } }
        public bool EnableIndexedViewToggle { get; private set; }
        public string DefaultPrinter { get { return m_sDefaultPrinter; } }
        public bool ShowChooseReportOnScanLabel { get { return m_bShowChooseReportOnScanLabel; } }
        public bool CanModifyScheduleLinkReport { get { return m_bCanModifyScheduleLinkReport; } }
        public bool CanRemoveWorkOrderOnShipmentClose { get { return m_bCanRemoveWorkOrderOnShipmentClose; } }
        public bool SkipCreateProductionRun { get { return m_bSkipCreateProductionRun; } }
        public bool ShipmentOverCapacity { get { return m_ShipmentOverCapacity; } }
        public string ApplicationPath { get { return m_ApplicationPath; } }
        public bool ShowTabCompleteOnSchedule { get { return m_bShowTabCompleteOnSchedule; } }
        public bool ShowTabAllOnSchedule { get { return m_bShowTabAllOnSchedule; } }
        public bool PurchaseOrderSentOnPrint { get { return m_PurchaseOrderSentOnPrint; } }
        public string RemotingIPAddress { get { return m_sRemotingIPAddress; } }
        public bool UseRemoting { get { return m_bUseRemoting; } set { m_bUseRemoting = value; } }
        public string RemotingServerName { get { return m_sRemotingServerName; } }
        public bool SecuritySetting { get { return m_bSecuritySetting; } }
        public bool ReleaseRelatedWOBySO { get { return m_ReleaseRelatedWOBySO; } }
        public bool ShowManufacturingTab { get { return m_bShowManufacturingTab; } }
        /// <summary>
        /// Empty when the file lacks the attribute. Otherwise it starts with any pooling or
        /// packet-size prefix that was missing from the file's text.
        /// </summary>
        public string ParadigmPlusConnectionString { get { return sParadigmPlusConnectionString; } }
        /// <summary>
        /// The protected setter lets a derived class replace the loaded string.
        /// SchedulerConnectionString follows that change.
        /// </summary>
        public string FENMEROConnectionString { get { return m_sFENMEROConnectionString; } protected set { m_sFENMEROConnectionString = value; } }
        /// <summary>
        /// Null when absent from the file. All three archive properties have public setters, so
        /// callers can replace the loaded values.
        /// </summary>
        public string ArchiveConnectionString { get; set; }
        public string ArchiveFENMERODatabaseName { get; set; }
        public string ArchiveLinkedServerName { get; set; }
        /// <summary>
        /// This is the same value as FENMEROConnectionString, so it includes any override and the
        /// added pooling and packet-size prefix.
        /// </summary>
        public string SchedulerConnectionString { get { return FENMEROConnectionString; } }
        public string ParadigmMasterConnectionString { get { return m_sParadigmMasterConnectionString; } }
        /// <summary>
        /// Guid.Empty when the file has no parseable TestUser value.
        /// </summary>
        public Guid TestUser { get { return m_gTestUser; } }
        public string DataAccessClass { get { return m_sDataAccessClass; } }
        public bool ViewTagUseColumnName { get { return m_sViewTagUseColumnName; } }
        public bool Shipping { get { return m_bShipping; } }
        public string ShippingReport { get { return m_sShippingReport; } }
        public string ShippingNoPriceReport { get { return m_sShippingNoPriceReport; } }
        public string InvoiceReport { get { return m_sInvoiceReport; } }
        public string PackingSlipReport { get { return m_sPackingSlipReport; } }
        public bool ModelRun { get { return m_bModelRun; } }
        /// <summary>
        /// Both resolutions default to 75 and take any integer the file gives.
        /// </summary>
        public int ResolutionWidth { get { return m_iResolutionWidth; } }
        public int ResolutionHeight { get { return m_iResolutionHeight; } }

        public bool AllowScheduleOrderWithoutReceivingParts { get { return m_bAllowScheduleOrderWithoutReceivingParts; } }
        /// <summary>
        /// The private setter lets the dealer-manufacturing block force the schedule view on.
        /// </summary>
        public bool ScheduleView { get { return m_bSchedules; } private set { m_bSchedules = value; } }
        public bool ShippingView { get { return m_bShippingView; } }
        public bool InvoiceView { get { return m_bInvoiceView; } }
        public bool AdvancedShippingModule { get { return m_bAdvShippingModule; } }
        public bool PlanShipment { get { return m_bPlanShipment; } }
        public bool TruckingModule { get { return m_bTruckingModule; } }
        public ShippingInfoTypes LocationRequirement { get { return m_eLocationRequired; } }
        /// <summary>
        /// The private setter lets the dealer-manufacturing block force barcode scanning on.
        /// </summary>
        public bool BarcodeScanning { get { return m_bBarcodeScanning; } private set { m_bBarcodeScanning = value; } }
        /// <summary>
        /// The live list is returned. Callers that add to or remove from it change what every other
        /// reader sees.
        /// </summary>
        public List<Machine> Machines { get { return m_oMachines; } }
        public int CSPMaxBarsAndParts { get { return m_iCSPMaxBarsAndParts; } }
        public int CSPMaxMemory { get { return m_iCSPMaxMemory; } }
        public int CSPMaxNumIterations { get { return m_iCSPMaxNumIterations; } }
        public double CSPMaxTimeIteration { get { return m_dCSPMaxTimeIteration; } }
        public double CSPMaxTime { get { return m_dCSPMaxTime; } }
        /// <summary>
        /// BinsPerCart has a public setter, unlike the starting cart and bin numbers next to it.
        /// </summary>
        public int BinsPerCart { get { return m_iBinsPerCart; } set { m_iBinsPerCart = value; } }
        public int StartingCartNumber { get { return m_iStartingCartNumber; } }
        public int StartingBinNumber { get { return m_iStartingBinNumber; } }
        public bool FOBVisible { get { return m_bFOBVisible; } }
        public bool POElectronicFile { get { return m_bPOElectronicFile; } }
        public bool POBrarerelImage { get { return m_bPOBrarerelImage; } }
        /// <summary>
        /// The private setters on these two exist for the dealer-manufacturing block in Initialize.
        /// </summary>
        public bool InventoryTransfer { get { return m_bInventoryTransfer; } private set { m_bInventoryTransfer = value; } }
        public bool InternalRequisition { get { return m_bInternalRequisition; } private set { m_bInternalRequisition = value; } }
        public Guid ClientID { get { return m_gClientID; } }
        public Guid ConfiguratorID { get { return m_gConfiguratorID; } }
        public Guid ConfiguratorVersion { get { return m_gConfiguratorVersion; } }
        public Int32 PKVersion { get { return m_nPKVersion; } }
        public bool GetGlassIntegrationFlag { get { return m_bGlassLabelIntegration; } }
        public string GetApplicationName { get { return m_sApplicationTitle; } }
        public bool ErrorBeep { get { return m_bErrorBeep; } }
        public int CommandTimeOut { get { return m_iCommandTimeOut; } }
        public bool AllowDuplicateShippingName { get { return m_bAllowDuplicateShippingName; } }
        public bool UpdateLoadDateWhenLoading { get { return m_bUpdateLoadDateWhenLoading; } }
        public bool AutoIncrementCreditMemo { get { return m_bAutoIncrementCreditMemo; } }
        public string BnBView { get { return m_sBnBView; } }
        public bool GlassExportView { get { return m_bGlassExportView; } }
        public bool IsReasonRequiredOnWOPlanDate { get { return m_bIsReasonRequiredOnWOPlanDate; } }
        public bool AllowNewInvoiceCalculatedProportionally { get { return m_bAllowNewInvoiceCalculatedProportionally; } }
        public string BnBVendor { get { return m_sBnBVendor; } }   
        public bool ShowReportOnBelowReorderPoint { get { return bShowReportOnBelowReorderPoint; } }
        public double RowLockExpiration { get { return m_fRowLockExpiration; } }
        public bool RestrictDoubleSavingInvoices { get { return m_RestrictDoubleSavingInvoices; } }
        public bool InvoiceSalesTaxFromLineItemTax { get { return m_bInvoiceSalesTaxFromLineItemTax; } }
        public bool RestrictIncompleteWOinScanning { get { return m_bRestrictIncompleteWOinScanning; } }
        public bool UseInvoiceStartCounter { get { return m_bUseInvoiceStartCounter; } }
        public string OptimCustomer { get { return m_sOptimCustomer; } }
        public int OptimPassword { get { return m_iOptimPassword; } }
        public string InvoiceExtraDataHeader { get { return m_sInvoiceExtraDataHeader; } }
        public string InvoiceExtraChargesHeader { get { return m_sInvoiceExtraChargesHeader; } }
        public bool AllowGroupByWindowForScanLabel { get { return m_AllowGroupByWindowForScanLabel; } }
        public int DefaultRadioButtonCompleteShipment { get { return m_iDefaultRadioButton; } }
        public bool MarkAllWOAsComplete { get { return m_MarkAllWOAsComplete; } }
        public int FlushReleaseAssembliesCount { get { return m_iFlushReleaseAssembliesCount; } }
        public bool BackgroundReleaseSchedules { get { return m_BackgroundReleaseSchedules; } }
        public bool UseAttributesPKFiltering { get { return m_UseAttributesPKFiltering; } }
        public bool RequireBackOrderReason { get { return m_RequireBackOrderReason; } }
        /// <summary>
        /// Upper-cased at load time, and BOTH when the attribute is absent.
        /// </summary>
        public string CapacityCompareType { get { return m_sCapacityCompareType; } }
        public bool ConfirmationProcess { get { return m_ConfirmationProcess; } }
        public bool PrintInvoiceReportByClient { get { return m_PrintInvoiceReportByClient; } }
        /// <summary>
        /// The private setter lets the dealer-manufacturing block force multiple currencies on.
        /// </summary>
        public bool UseMultipleCurrencies { get { return m_UseMultipleCurrencies; } private set { m_UseMultipleCurrencies = value; } }
        public bool PromptPurchaseOrderOutstandingWhenOverReceiving { get { return m_PromptPurchaseOrderOutstandingWhenOverReceiving; } }
        public bool PurchasingWarningForOverReceiving { get { return m_PurchasingWarningForOverReceiving; } }
        public bool PurchaseOrderOutstandingFlag { get { return m_PurchaseOrderOutstandingFlag; } }
        public bool ContractAdjustments { get { return m_ContractAdjustments; } }
        /// <summary>
        /// The live dictionary is returned. Changes made by a caller are seen by every holder of
        /// this instance. A clone has its own dictionary, because cloning reloads the file.
        /// </summary>
        public Dictionary<string, string> POIntegrationDictionary { get { return m_dcPOIntegrationDictionary; } }
        public bool ShippingETAModule { get { return m_ShippingETAModule; } }
        public string ShippingETAEmailFaxReportID { get { return m_ShippingETAEmailFaxReportID; } }

        public bool DropNumDescShippingManifest { get { return m_DropNumDescShippingManifest; } }
        public bool DropNumDescPackingSlip { get { return m_DropNumDescPackingSlip; } }
        public bool DropNumDescExceptionReport { get { return m_DropNumDescExceptionReport; } }
        public bool DisplayBackorderQuantityInTracking { get { return m_DisplayBackorderQuantityInTracking; } }
        public bool ScanToShipmentShowAllWorkOrders { get { return m_ScanToShipmentShowAllWorkOrders; } }
        public bool ScanToShipmentShowDetails { get { return m_ScanToShipmentShowDetails; } }
        /// <summary>
        /// The live color map is returned. A status absent from the file has no entry, so lookups
        /// should use TryGetValue or ContainsKey.
        /// </summary>
        public Dictionary<string, Color> ScanToShipmentStatusColors { get { return m_ScanToShipmentStatusColors; } }
        public bool UseServiceQuotes { get { return m_bUseServiceQuotes; } }
        public bool InvoiceServiceQuotesWhenAnyAppointmentComplete { get { return m_bInvoiceServiceQuotesWhenAnyAppointmentComplete; } }
        public bool ServiceOrderManufacturedLinesAreShipped { get; private set; }
        public bool InvoiceServiceQuotesWithResourceScheduling { get; private set; }
        public bool LoadBalancing { get { return m_bLoadBalancing; } }
        public string MultiSiteID { get { return m_sMultiSiteID; } }
        public bool LandedCosts { get { return m_LandedCosts; } }
        public bool PrintFaxInvoicesShowQuoteType { get { return m_PrintFaxInvoicesShowQuoteType; } }
        public string ReturnDisplayName { get { return m_sReturnDisplayName; } set { m_sReturnDisplayName = value; } }
        public string PrintFaxInvoicesSortOrder { get { return m_sPrintFaxInvoicesSortOrder; } }
        public bool MultiSite { get { return m_MultiSite; } }
        public int MinimumRedateDays { get { return m_iMinimumRedateDays; } }
        public bool ManufacturingModuleShowCheckBoxes { get { return m_bManufacturingModuleShowCheckBoxes; } }
        public int RedateBackorderReasonID { get { return m_sRedateBackorderReasonID; } }
        public bool ShowItemGroupIntegrationFields { get; private set; }
        public bool HideQuantitiesOnInvAdjustmentScanForm { get; private set; }
        public string DefaultInventoryAdjustmentScanReason { get; private set; }
        public string ScanFormDelimiter { get; private set; }
        public bool EnableReplacementParts { get; set; }
        public bool StartDateAutoOverRide { get { return m_StartDateAutoOverRide; } }
        public bool AutoConfirmInventoryTransfer { get; private set; }
        public string LocationScanningPrefix { get; private set; }
        public string SubLocationScanningPrefix { get; private set; }
        public string SalesOrderScanningPrefix { get; private set; }
        /// <summary>
        /// These three have public setters, so callers may change them after loading.
        /// </summary>
        public bool BinCartAreInts { get; set; }
		public bool ClearPurchaseOrderIntegrationDataOnUpdate { get; set; }
        public bool ClearPurchasedPartsGroupsIntegrationDataOnUpdate { get; set; }
        public ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues ScanAssemblyToShipmentLoadChildAssembliesVisibility { get; private set; }
        public ScanAssemblyToShipmentLoadChildDefaultValues ScanAssemblyToShipmentLoadChildDefault { get; private set; }
        public bool CombineInternalRequisitionPartsIntoSinglePurchaseOrder { get; private set; }
        public bool PreventChangingQuantityInMassMaintenance { get; private set; }
        public string ReportDataSourcePath { get; set; }
        public string MachineIntegrationDataSourcePath { get; set; }
        public bool UseProductionSequencing { get; set; }
        /// <summary>
        /// Public setter. The loader assigns it only when the text parses, so 60 stays otherwise.
        /// </summary>
        public int MaxNumberOfDatesToCheckForValidStartDates { get; set; }
        public string ViewFieldCustomizerAssembly { get; private set; }
        public string ViewFieldCustomizerClass { get; private set; }
        public bool EnableShipmentCompletionReports { get; private set; }
        public string SendShippingCompletionReportSubject { get; private set; }
        public string SendShippingCompletionReportToEmailID { get; private set; }

        public bool EnableReworkOfInvoicedAndShippedWorkOrders { get; private set; }
        public int DefaultReworkReasonCodeID { get; private set; }
        public int ActiveReportsTimeout { get; private set; }
        public bool PreventLoadForCreditHold { get; private set; }
        /// <summary>
        /// Always at least 1, since the default is 10 and the loader takes only positive numbers.
        /// </summary>
        public int InventoryForecastGroupSize { get; private set; }
        public int ProofOfDeliveryInvoicingDelay { get; private set; }
        public bool UseFlatAssemblyInstructionsForViews { get; private set; }
        public bool UseFlatPartInstructionsForViews { get; private set; }
        public bool LogStartDateCalculation { get; private set; }
        public int DeliveryNotesNumber { get; private set; }
        /// <summary>
        /// Always positive: the default is 30000, and the loader takes only positive values.
        /// </summary>
        public int PrintActiveReportTimeout { get; private set; }
        public int PrintReportTimeoutNumberOfPages { get; private set; }

        public bool DoNotMarkWorkOrdersCompleteWhenBackOrddersExist { get; private set; }
        public bool DoNotConsiderShippedAssembliesInvoiceable { get; private set; }
        public bool SkipPurchaseOrderEDIFileDialog { get; private set; }
        public string ShipmentAttachmentAzureStorageAccount { get; private set; }
        public string ShipmentAttachmentAzureContainer { get; private set; }
        public bool CollectHistoricalPurchaseOrderInformation { get; private set; }
        public NegativeQtyInventoryAdjustmentAlertType NegativeQtyInventoryAdjustmentAlertType { get; private set; }
        public bool SendShippingCompletionReportOnLoading { get; private set; }
        public bool RestrictBinLocationToSubLocations { get { return m_bRestrictBinLocationToSubLocations; } }
        public bool KeepExistingStartDatesOnBatch { get; private set; }
        public bool PaperlessPrintForAllIncompleteWorkstations { get; private set; }
        public ScheduledStatus MinWorkOrderStatusToAllowScanComplete { get; private set; }
        public bool LockLineOnBomEdit { get; private set; }
        public string PurchaseOrderLineDescriptionHierarchy { get; private set; }
        #endregion
        #endregion
    }
}
