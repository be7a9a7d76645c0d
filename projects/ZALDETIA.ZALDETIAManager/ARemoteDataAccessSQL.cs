using System;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The server database data access, which saves line item masters one by one.</summary>
    public abstract class ARemoteDataAccessSQL : IDataAccess
    {
        public abstract bool LoadQuote(ref clsQuotation oQD);

        /// <summary>Loads the quote with the given number; false when none has it.</summary>
        public abstract bool LoadQuote(ref clsQuotation oQD, string QuoteNumber);

        /// <summary>Loads the quote with the columns of the given row schema version.</summary>
        public abstract bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version);

        /// <summary>Fills the master, found by its LineItemMasterID, with its lines.</summary>
        public abstract void LoadLineItemMaster(ref clsLineItemMaster oIM);

        public abstract bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID);

        public abstract bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID);

        /// <summary>The quote's number on the server; empty when the server has none.</summary>
        public abstract string GetQuoteNumber(Guid QuoteID);

        public abstract string GetClientExtraField(Guid ClientID, int Field);

        public abstract System.Collections.Generic.List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName);

        public abstract int GetPublishVersion(int brandID, int pkVersion);

        public abstract TormeVex.ExcludedDatesList GetAllExcludedDates();

        /// <summary>The IDs of the licences the user holds for the module (a LicensedModules name).</summary>
        public abstract System.Collections.Generic.List<int> GetLicenseIDsForUser(Guid userID, string applicationName);

        /// <summary>The ID of the client's licence for the module.</summary>
        public abstract int GetLicenseIDForClient(Guid clientID, string applicationName);

        public abstract TormeVex.NameValue.NameGUIDList GetAllClientsForUser(Guid UserID, bool bManufacturer);

        /// <summary>Sends the fields of the master and its lines that changed.</summary>
        public abstract bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion);

        public abstract bool LockQuoteExclusive(Guid quoteID, Guid userID);

        public abstract string GetLockUserName(Guid QuoteID);

        /// <summary>Whether, and why, the quote is locked.</summary>
        public abstract LockReason QuoteLocked(Guid QuoteID);

        public abstract void UnlockQuote(Guid quoteID, Guid userID);

        public abstract TormeVex.WorkflowGroupList GetAllWorkflowGroups();

        /// <summary>The task definitions, of custom processes or of workflows.</summary>
        public abstract TormeVex.TaskList GetAllTasks(bool customProcess);

        /// <summary>The workflow template that fits the quote's client, segment and order type; an empty one (WorkflowID 0) when none does.</summary>
        public abstract TormeVex.Workflow FindWorkflow(TormeVex.QuoteWFInfo oQuote);

        /// <summary>The quote's workflow; WorkflowID 0 when it has none.</summary>
        public abstract TormeVex.QuoteWFInfo GetQuoteWFInfo(Guid quoteID);

        public abstract bool SaveQuoteWFInfo(TormeVex.QuoteWFInfo oQuote);

        public abstract bool DeleteQuoteWFInfo(Guid quoteID);

        /// <summary>The days on which no workflow task of the licence's clients is worked.</summary>
        public abstract System.Collections.Generic.List<DateTime> GetWorkflowUnavailableDates(int licenseID);

        public abstract TormeVex.NotificationList GetNotificationsForUser(Guid userID, bool manufacturer);

        public abstract int GetNotificationsCountForUser(Guid userId, bool manufacturer);

        public abstract TormeVex.QuoteWFInfoList GetQuoteWFInfosForUser(Guid userID, bool manufacturer, int iStartIndex, int iPageLength, TormeVex.QuoteWFInfoSortOptions eOption);

        public abstract TormeVex.QuoteTaskList GetQuoteTasksForUser(Guid userID, bool manufacturer, System.Collections.Generic.List<int> groupIDs, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, TormeVex.QuoteTaskSortOptions eOption);

        public abstract TormeVex.QuoteTaskList GetCustomProcessQuoteTasksForUser(Guid userID, bool manufacturer, System.Collections.Generic.List<int> groupIDs, System.Collections.Generic.List<int> brandIDs, System.Collections.Generic.List<int> salesTerritories);

        public abstract TormeVex.WorkflowTaskList GetCustomProcessTasksForUser(Guid userID, bool manufacturer, System.Collections.Generic.List<int> groupIDs);
    }
}
