using System;
using CommonLibrary.Quotation;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The server database data access, which saves line item masters one by one.</summary>
    public abstract class ARemoteDataAccessSQL : IDataAccess
    {
        public abstract bool LoadQuote(ref clsQuotation oQD);

        public abstract bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID);

        public abstract bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID);

        public abstract TormeVex.ExcludedDatesList GetAllExcludedDates();

        /// <summary>The IDs of the licences the user holds for the module (a LicensedModules name).</summary>
        public abstract System.Collections.Generic.List<int> GetLicenseIDsForUser(Guid userID, string applicationName);

        /// <summary>The ID of the client's licence for the module.</summary>
        public abstract int GetLicenseIDForClient(Guid clientID, string applicationName);

        public abstract TormeVex.NameValue.NameGUIDList GetAllClientsForUser(Guid UserID, bool bManufacturer);

        /// <summary>Sends the fields of the master and its lines that changed.</summary>
        public abstract bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion);
    }
}
