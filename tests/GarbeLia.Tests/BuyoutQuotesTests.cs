using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace GarbeLia.Tests
{
    /// <summary>
    /// A parent's buyouts are its child quotes linked with the comment "buyout", loaded from the
    /// server; a loaded quote that is not a live child stops there, before its lines are read.
    /// </summary>
    public class BuyoutQuotesTests
    {
        /// <summary>The server database: the quotes it holds, and the loads asked of it.</summary>
        private class Server : ARemoteDataAccessSQL
        {
            public readonly Dictionary<Guid, clsQuotation> Quotes = new Dictionary<Guid, clsQuotation>();
            public readonly List<QuoteRowSchemaVersions> Loads = new List<QuoteRowSchemaVersions>();

            public override bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version)
            {
                Loads.Add(Version);
                clsQuotation stored = Quotes[oQD.QuotationID];
                oQD.ChildType = stored.ChildType;
                oQD.Status = stored.Status;
                return true;
            }

            public override bool LoadQuote(ref clsQuotation oQD) { throw new InvalidOperationException(); }
            public override bool LoadQuote(ref clsQuotation oQD, string QuoteNumber) { throw new InvalidOperationException(); }
            public override void LoadLineItemMaster(ref clsLineItemMaster oIM) { throw new InvalidOperationException(); }
            public override bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID) { throw new InvalidOperationException(); }
            public override bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID) { throw new InvalidOperationException(); }
            public override string GetQuoteNumber(Guid QuoteID) { throw new InvalidOperationException(); }
            public override string GetClientExtraField(Guid ClientID, int Field) { throw new InvalidOperationException(); }
            public override List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName) { throw new InvalidOperationException(); }
            public override int GetPublishVersion(int brandID, int pkVersion) { throw new InvalidOperationException(); }
            public override ExcludedDatesList GetAllExcludedDates() { throw new InvalidOperationException(); }
            public override List<int> GetLicenseIDsForUser(Guid userID, string applicationName) { throw new InvalidOperationException(); }
            public override int GetLicenseIDForClient(Guid clientID, string applicationName) { throw new InvalidOperationException(); }
            public override TormeVex.NameValue.NameGUIDList GetAllClientsForUser(Guid UserID, bool bManufacturer) { throw new InvalidOperationException(); }
            public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion) { throw new InvalidOperationException(); }
            public override bool LockQuoteExclusive(Guid quoteID, Guid userID) { throw new InvalidOperationException(); }
            public override string GetLockUserName(Guid QuoteID) { throw new InvalidOperationException(); }
            public override LockReason QuoteLocked(Guid QuoteID) { throw new InvalidOperationException(); }
            public override void UnlockQuote(Guid quoteID, Guid userID) { throw new InvalidOperationException(); }
            public override WorkflowGroupList GetAllWorkflowGroups() { throw new InvalidOperationException(); }
            public override TaskList GetAllTasks(bool customProcess) { throw new InvalidOperationException(); }
            public override Workflow FindWorkflow(QuoteWFInfo oQuote) { throw new InvalidOperationException(); }
            public override QuoteWFInfo GetQuoteWFInfo(Guid quoteID) { throw new InvalidOperationException(); }
            public override bool SaveQuoteWFInfo(QuoteWFInfo oQuote) { throw new InvalidOperationException(); }
            public override bool DeleteQuoteWFInfo(Guid quoteID) { throw new InvalidOperationException(); }
            public override List<DateTime> GetWorkflowUnavailableDates(int licenseID) { throw new InvalidOperationException(); }
            public override NotificationList GetNotificationsForUser(Guid userID, bool manufacturer) { throw new InvalidOperationException(); }
            public override int GetNotificationsCountForUser(Guid userId, bool manufacturer) { throw new InvalidOperationException(); }
            public override QuoteWFInfoList GetQuoteWFInfosForUser(Guid userID, bool manufacturer, int iStartIndex, int iPageLength, QuoteWFInfoSortOptions eOption) { throw new InvalidOperationException(); }
            public override QuoteTaskList GetQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, QuoteTaskSortOptions eOption) { throw new InvalidOperationException(); }
            public override QuoteTaskList GetCustomProcessQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, List<int> brandIDs, List<int> salesTerritories) { throw new InvalidOperationException(); }
            public override WorkflowTaskList GetCustomProcessTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs) { throw new InvalidOperationException(); }
        }

        [Fact]
        public void OnlyLiveChildrenLinkedAsBuyoutGoOnToTheirLines()
        {
            Server server = new Server();
            clsQuotation parent = new clsQuotation();
            foreach (var child in new[] {
                new { Comment = "Buyout", Type = ChildQuoteTypes.Child, Status = QuoteStatus.Cancelled },
                new { Comment = "buyout", Type = ChildQuoteTypes.Child, Status = QuoteStatus.Parked },
                new { Comment = "BUYOUT", Type = ChildQuoteTypes.Copy, Status = QuoteStatus.NotSpecified },
                new { Comment = "Warranty", Type = ChildQuoteTypes.Child, Status = QuoteStatus.NotSpecified } })
            {
                Guid id = Guid.NewGuid();
                server.Quotes[id] = new clsQuotation { QuotationID = id, ChildType = child.Type, Status = child.Status };
                parent.ChildQuotes.Add(new QuoteRelationShip { ChildID = id, Comment = child.Comment });
            }

            Assert.Empty(CustomRemoteDataAccess.GetAllBuyoutQuotes(parent, new clsApplicationObject { RemoteDataAccessSQL = server }));
            // The three buyouts were loaded with the live build's columns; the warranty link was not.
            Assert.Equal(new List<QuoteRowSchemaVersions> { QuoteRowSchemaVersions.clsLiveBuildVersion, QuoteRowSchemaVersions.clsLiveBuildVersion, QuoteRowSchemaVersions.clsLiveBuildVersion }, server.Loads);
        }
    }
}
