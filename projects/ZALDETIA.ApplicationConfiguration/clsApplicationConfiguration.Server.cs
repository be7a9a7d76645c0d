using System;
using System.Collections.Generic;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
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

        public string CommentRoomFieldTitle { get; set; }
        public bool IncludeIncompletePaymentsInTotals { get; set; }
        public List<string> DuplicateClientCheckFields { get; set; }
        public string AddressReplaceTextForBilling { get; set; }
        public string CustomStoredProcedureToExecuteOnProjectSQLSave { get; set; }
        public string QuoteArchiveSearchFields { get; set; }
        public TormeVex.SeparationMode.SeparationMode SeparationMode { get; set; }
        public TormeVex.BrandFilterType BrandFilter { get; set; }
        public string LineItemNotesFieldForReleaseScreensShippingInstructions { get; set; }

        public bool GenerateLineItemHistoryForChildLines { get; set; }
        public string InstallationChargeLabel { get; set; }
        public bool GenerateLineItemHistoryForNumbersLessThanZero { get; set; }
        public bool CheckForTranslatedPrefsGlobalChanges { get; set; }
        public bool SwitchToLatestDBSchemaVersion { get; set; }
        public bool PrependClientIDToClientNameInSearch { get; set; }
        public bool AllowInternalUserClientAssociations { get; set; }
        public bool EnableTwoStepCompanyPricingFields { get; set; }
        public bool ShowAllLinesForSpecialOrderLIMsInCustomProcess { get; set; }
        public bool UseSnapshotTransaction { get; set; }
        public bool ShowCustomQuoteStatusTab { get; set; }
        public string CustomStoredProcedureToExecuteOnSQLSave { get; set; }
        public bool SaveWorkflowQueueNotifications { get; set; }
        public bool InstallationChargesUseMetricUnits { get; set; }
        public bool SyncBrandFilteringBetweenUserAndClient { get; set; }
        public bool TwoStepStoresCustomerPricingInExtraFields { get; set; }
        public bool EnableProductFilterVersionFilteringRules { get; set; }
        public bool GenerateBOMOnClientMachine { get; set; }
        public bool GenerateBOMOnClientMachineForExternalUsers { get; set; }
    }
}
