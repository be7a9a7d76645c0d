/*
 * Stands in for the remote SQL data access by overriding its calls to read and write public
 * in-memory collections that each test fills beforehand and inspects afterwards. Quotes, saved
 * workflow info, locks and user names live in dictionaries keyed by ID. The workflow lookup always
 * returns Template, and the licence lookup always returns LicenseID, which is the one ID that gets
 * the shared UnavailableDates. Calls with no collection behind them return fixed empty or negative
 * values. GetQuoteTasksForUser also records the group IDs it was given.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.WorkflowProject.Tests
{
    /// <summary>The server database as the workflow uses it: one template, saved workflows, licence dates, groups, locks and quotes.</summary>
    internal class Server : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
    {
        /// <summary>
        /// Returned for every client by GetLicenseIDForClient, and the only licence that gets the
        /// shared UnavailableDates list back.
        /// </summary>
        public const int LicenseID = 7;
        public Workflow Template = new Workflow();
        /// <summary>
        /// Holds the very object passed to SaveQuoteWFInfo, so tests can check identity with
        /// Assert.Same and not only equal values.
        /// </summary>
        public readonly Dictionary<Guid, QuoteWFInfo> Saved = new Dictionary<Guid, QuoteWFInfo>();
        public readonly List<DateTime> UnavailableDates = new List<DateTime>();
        public readonly WorkflowGroupList Groups = new WorkflowGroupList();
        /// <summary>
        /// Maps a quote ID to the user holding its lock; a missing key means the quote is unlocked.
        /// </summary>
        public readonly Dictionary<Guid, Guid> Locks = new Dictionary<Guid, Guid>();
        /// <summary>
        /// Read by GetLockUserName with the lock holder's ID; a holder missing here makes that
        /// lookup throw.
        /// </summary>
        public readonly Dictionary<Guid, string> UserNames = new Dictionary<Guid, string>();
        public readonly Dictionary<Guid, clsQuotation> Quotes = new Dictionary<Guid, clsQuotation>();
        /// <summary>
        /// Set on each GetQuoteTasksForUser call so a test can see which group IDs the helper asked
        /// for; it is null until then.
        /// </summary>
        public List<int> LastGroupIDs;

        /// <summary>
        /// Replaces the caller's object with the stored instance, so later changes act on the
        /// object in Quotes; an unknown ID leaves oQD as it was and returns false.
        /// </summary>
        public override bool LoadQuote(ref clsQuotation oQD)
        {
            clsQuotation quote;
            if (!Quotes.TryGetValue(oQD.QuotationID, out quote))
                return false;
            oQD = quote;
            return true;
        }

        public override bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version) { return LoadQuote(ref oQD); }

        /// <summary>
        /// Scans every stored quote and takes the first whose number matches; when numbers are
        /// duplicated, which quote wins depends on dictionary order.
        /// </summary>
        public override bool LoadQuote(ref clsQuotation oQD, string QuoteNumber)
        {
            foreach (clsQuotation quote in Quotes.Values)
            {
                if (quote.QuoteNumber == QuoteNumber)
                {
                    oQD = quote;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Grants the lock when the quote is free or already held by the same user, so locking
        /// again does no harm; if another user holds it, the call fails and changes nothing.
        /// </summary>
        public override bool LockQuoteExclusive(Guid quoteID, Guid userID)
        {
            Guid holder;
            if (Locks.TryGetValue(quoteID, out holder) && holder != userID)
                return false;
            Locks[quoteID] = userID;
            return true;
        }

        /// <summary>
        /// Throws KeyNotFoundException when the quote is not locked or the holder has no entry in
        /// UserNames.
        /// </summary>
        public override string GetLockUserName(Guid QuoteID) { return UserNames[Locks[QuoteID]]; }

        public override string GetQuoteNumber(Guid QuoteID)
        {
            clsQuotation quote;
            return Quotes.TryGetValue(QuoteID, out quote) ? quote.QuoteNumber : string.Empty;
        }

        public override string GetClientExtraField(Guid ClientID, int Field) { return string.Empty; }
        public override List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName) { return new List<Guid>(); }
        public override int GetPublishVersion(int brandID, int pkVersion) { return -1; }

        /// <summary>
        /// Only the holder can release a lock; a call from anyone else, or for an unlocked quote,
        /// does nothing.
        /// </summary>
        public override void UnlockQuote(Guid quoteID, Guid userID)
        {
            Guid holder;
            if (Locks.TryGetValue(quoteID, out holder) && holder == userID)
                Locks.Remove(quoteID);
        }

        public override WorkflowGroupList GetAllWorkflowGroups() { return Groups; }
        /// <summary>
        /// Ignores the quote and always returns Template, so each test decides which workflow fits.
        /// </summary>
        public override Workflow FindWorkflow(QuoteWFInfo oQuote) { return Template; }

        /// <summary>
        /// An unknown quote gets a fresh empty QuoteWFInfo, not null.
        /// </summary>
        public override QuoteWFInfo GetQuoteWFInfo(Guid quoteID)
        {
            QuoteWFInfo info;
            return Saved.TryGetValue(quoteID, out info) ? info : new QuoteWFInfo();
        }

        /// <summary>
        /// Overwrites any earlier entry for the same quote and never reports failure.
        /// </summary>
        public override bool SaveQuoteWFInfo(QuoteWFInfo oQuote)
        {
            Saved[oQuote.QuoteID] = oQuote;
            return true;
        }

        public override bool DeleteQuoteWFInfo(Guid quoteID) { return Saved.Remove(quoteID); }
        public override int GetLicenseIDForClient(Guid clientID, string applicationName) { return LicenseID; }
        /// <summary>
        /// Any other licence gets a new empty list, so no day is blocked for it.
        /// </summary>
        public override List<DateTime> GetWorkflowUnavailableDates(int licenseID) { return licenseID == LicenseID ? UnavailableDates : new List<DateTime>(); }

        public override QuoteTaskList GetQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, QuoteTaskSortOptions eOption)
        {
            LastGroupIDs = groupIDs;
            return new QuoteTaskList();
        }
    }
}
