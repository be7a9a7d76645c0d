/*
 * Holds the server data access settings and fills them through ProcessServerSetting, which matches
 * each name exactly and stores raw text, the caller's boolean, a trimmed comma-split list, a
 * parsed TormeVex enum or a parsed integer. Four ERP sync flags are written onto the existing
 * DataSyncConfiguration object rather than onto properties of this class. Names it does not claim
 * go on to ProcessNewClientSetting, so the chain continues from here. Unlike the other settings,
 * these properties have public setters, so code outside the loading can change them too.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) reads, from the configuration files as the other settings.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Where the archive databases are (null when the configuration names none).</summary>
        public ArchiveConfiguraton ArchiveConfiguraton { get; set; }

        /// <summary>What the server sends on to the ERP when it saves.</summary>
        public DataSyncConfiguration DataSyncConfiguration { get; set; } = new DataSyncConfiguration();

        /// <summary>Where unit configurations are kept besides SQL Server (null: SQL Server only).</summary>
        public UnitConfigurationBlobStorageConfiguration UnitConfigurationBlobStorageConfiguration { get; set; }

        /// <summary>The search fields the sold-to search covers, as the configuration lists them.</summary>
        public string EnableSoldToSearch { get; set; } = string.Empty;

        /// <summary>
        /// CommentRoomFieldTitle and InstallationChargeLabel start with built-in captions;
        /// AddressReplaceTextForBilling, CustomStoredProcedureToExecuteOnProjectSQLSave and
        /// QuoteArchiveSearchFields have no initializer and stay null until a setting names them,
        /// so readers must allow for null.
        /// </summary>
        public string CommentRoomFieldTitle { get; set; } = "Comment/Room";
        public bool IncludeIncompletePaymentsInTotals { get; set; }
        /// <summary>The client fields a new client is checked against for duplicates, as the configuration lists them (comma separated).</summary>
        public List<string> DuplicateClientCheckFields { get; set; } = new List<string>();
        public string AddressReplaceTextForBilling { get; set; }
        public string CustomStoredProcedureToExecuteOnProjectSQLSave { get; set; }
        public string QuoteArchiveSearchFields { get; set; }
        /// <summary>
        /// SeparationMode and BrandFilter keep their enum's default value until a setting's text
        /// parses as one of their members.
        /// </summary>
        public TormeVex.SeparationMode.SeparationMode SeparationMode { get; set; }
        public TormeVex.BrandFilterType BrandFilter { get; set; }
        public string LineItemNotesFieldForReleaseScreensShippingInstructions { get; set; } = string.Empty;

        /// <summary>
        /// Every flag in this class starts false.
        /// </summary>
        public bool GenerateLineItemHistoryForChildLines { get; set; }
        public string InstallationChargeLabel { get; set; } = "Installation";
        public bool GenerateLineItemHistoryForNumbersLessThanZero { get; set; }
        public bool CheckForTranslatedPrefsGlobalChanges { get; set; }
        public bool SwitchToLatestDBSchemaVersion { get; set; }
        public bool PrependClientIDToClientNameInSearch { get; set; }
        public bool AllowInternalUserClientAssociations { get; set; }
        public bool EnableTwoStepCompanyPricingFields { get; set; }
        public bool ShowAllLinesForSpecialOrderLIMsInCustomProcess { get; set; }
        public bool UseSnapshotTransaction { get; set; }
        public bool ShowCustomQuoteStatusTab { get; set; }
        /// <summary>
        /// Starts empty, whereas CustomStoredProcedureToExecuteOnProjectSQLSave starts null.
        /// </summary>
        public string CustomStoredProcedureToExecuteOnSQLSave { get; set; } = string.Empty;
        public bool SaveWorkflowQueueNotifications { get; set; }
        public bool InstallationChargesUseMetricUnits { get; set; }
        public bool SyncBrandFilteringBetweenUserAndClient { get; set; }
        public bool TwoStepStoresCustomerPricingInExtraFields { get; set; }
        public bool EnableProductFilterVersionFilteringRules { get; set; }
        public bool GenerateBOMOnClientMachine { get; set; }
        public bool GenerateBOMOnClientMachineForExternalUsers { get; set; }

        /// <summary>The end of the settings' chain: these members, the user management's (ZALDETIA.UserManagement) and the unit-test run's (RunUnitTestTemplate), each by its own name.</summary>
        private void ProcessServerSetting(string Name, string sValue, bool bValue)
        {
            int iValue;
            // Parsed once for every name, though only EnableDealerPrefix and
            // GrossMarginRoundingPrecision use it; int.TryParse accepts surrounding whitespace and
            // a sign, so " -2 " gives -2, while "2.5" or empty text fails.
            bool bIsInt = int.TryParse(sValue, out iValue);
            switch (Name)
            {
                case "EnableSoldToSearch": EnableSoldToSearch = sValue; break;
                case "CommentRoomFieldTitle": CommentRoomFieldTitle = sValue; break;
                case "IncludeIncompletePaymentsInTotals": IncludeIncompletePaymentsInTotals = bValue; break;
                case "AddressReplaceTextForBilling": AddressReplaceTextForBilling = sValue; break;
                case "CustomStoredProcedureToExecuteOnProjectSQLSave": CustomStoredProcedureToExecuteOnProjectSQLSave = sValue; break;
                case "QuoteArchiveSearchFields": QuoteArchiveSearchFields = sValue; break;
                // "Name, Phone,Email" gives Name, Phone and Email; a later occurrence of the name
                // replaces the whole list.
                case "DuplicateClientCheckFields":
                    DuplicateClientCheckFields = new List<string>(sValue.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)).ConvertAll(s => s.Trim());
                    break;
                case "SeparationMode":
                    TormeVex.SeparationMode.SeparationMode eMode;
                    // Enum.TryParse is case-sensitive here and accepts a numeric string; a failed
                    // parse leaves SeparationMode unchanged.
                    if (Enum.TryParse(sValue, out eMode)) SeparationMode = eMode;
                    break;
                case "BrandFilter":
                    TormeVex.BrandFilterType eFilter;
                    if (Enum.TryParse(sValue, out eFilter)) BrandFilter = eFilter;
                    break;
                case "LineItemNotesFieldForReleaseScreensShippingInstructions": LineItemNotesFieldForReleaseScreensShippingInstructions = sValue; break;
                case "GenerateLineItemHistoryForChildLines": GenerateLineItemHistoryForChildLines = bValue; break;
                case "InstallationChargeLabel": InstallationChargeLabel = sValue; break;
                case "GenerateLineItemHistoryForNumbersLessThanZero": GenerateLineItemHistoryForNumbersLessThanZero = bValue; break;
                case "CheckForTranslatedPrefsGlobalChanges": CheckForTranslatedPrefsGlobalChanges = bValue; break;
                case "SwitchToLatestDBSchemaVersion": SwitchToLatestDBSchemaVersion = bValue; break;
                case "PrependClientIDToClientNameInSearch": PrependClientIDToClientNameInSearch = bValue; break;
                case "AllowInternalUserClientAssociations": AllowInternalUserClientAssociations = bValue; break;
                case "EnableTwoStepCompanyPricingFields": EnableTwoStepCompanyPricingFields = bValue; break;
                case "ShowAllLinesForSpecialOrderLIMsInCustomProcess": ShowAllLinesForSpecialOrderLIMsInCustomProcess = bValue; break;
                case "UseSnapshotTransaction": UseSnapshotTransaction = bValue; break;
                case "ShowCustomQuoteStatusTab": ShowCustomQuoteStatusTab = bValue; break;
                case "CustomStoredProcedureToExecuteOnSQLSave": CustomStoredProcedureToExecuteOnSQLSave = sValue; break;
                case "SaveWorkflowQueueNotifications": SaveWorkflowQueueNotifications = bValue; break;
                case "InstallationChargesUseMetricUnits": InstallationChargesUseMetricUnits = bValue; break;
                case "SyncBrandFilteringBetweenUserAndClient": SyncBrandFilteringBetweenUserAndClient = bValue; break;
                case "TwoStepStoresCustomerPricingInExtraFields": TwoStepStoresCustomerPricingInExtraFields = bValue; break;
                case "EnableProductFilterVersionFilteringRules": EnableProductFilterVersionFilteringRules = bValue; break;
                case "GenerateBOMOnClientMachine": GenerateBOMOnClientMachine = bValue; break;
                case "GenerateBOMOnClientMachineForExternalUsers": GenerateBOMOnClientMachineForExternalUsers = bValue; break;
                // These four cases write into the current DataSyncConfiguration instance, so it
                // must be non-null while settings are read; replacing it through its public setter
                // afterwards drops these values unless the new instance carries them.
                case "SyncClientDataToERP": DataSyncConfiguration.SyncClientDataToERP = bValue; break;
                case "SyncDiscountsAndChargesDataToERP": DataSyncConfiguration.SyncDiscountsAndChargesDataToERP = bValue; break;
                case "SyncQuoteHeaderFieldDataToERP": DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP = bValue; break;
                case "SyncUserMasterDataToERP": DataSyncConfiguration.SyncUserMasterDataToERP = bValue; break;
                // A non-integer text leaves EnableDealerPrefix as it was;
                // GrossMarginRoundingPrecision below follows the same rule.
                case "EnableDealerPrefix": if (bIsInt) EnableDealerPrefix = iValue; break;
                case "UseWindowStoreFunctionality": UseWindowStoreFunctionality = bValue; break;
                case "CanAssignSameGroupSecurityLevel": CanAssignSameGroupSecurityLevel = bValue; break;
                case "GrossMarginRoundingPrecision": if (bIsInt) GrossMarginRoundingPrecision = iValue; break;
                // Unclaimed names continue to ProcessNewClientSetting, whose own default passes
                // them on to ProcessBidSheetSetting.
                default: ProcessNewClientSetting(Name, sValue, bValue); break;
            }
        }
    }
}
