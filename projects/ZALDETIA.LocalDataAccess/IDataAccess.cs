using System;
using TormeVex.Quotation;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The quote repository the client works against: the local store or the server database.</summary>
    public partial interface IDataAccess
    {
        bool LoadQuote(ref clsQuotation oQD);

        /// <summary>Loads the quote with the given number; false when none has it.</summary>
        bool LoadQuote(ref clsQuotation oQD, string QuoteNumber);

        /// <summary>Saves the quote and returns the ID of the history entry written for it.</summary>
        bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID);

        bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID);

        /// <summary>The days on which nothing ships.</summary>
        TormeVex.ExcludedDatesList GetAllExcludedDates();

        /// <summary>Locks the quote for this user alone; false when someone else holds it.</summary>
        bool LockQuoteExclusive(Guid quoteID, Guid userID);

        /// <summary>The name of the user who holds the quote's lock.</summary>
        string GetLockUserName(Guid QuoteID);

        void UnlockQuote(Guid quoteID, Guid userID);

        /// <summary>When the quote's lock was taken.</summary>
        DateTime GetLockTime(Guid QuoteID);

        /// <summary>The user the data access works for.</summary>
        Guid UserID { get; set; }

        /// <summary>The configurator of the type; Guid.Empty when there is none.</summary>
        Guid GetConfiguratorID(TormeVex.ConfiguratorTypes type);

        /// <summary>The quote's status, names and flags without its lines; its children too when LoadChildren.</summary>
        QuoteLimitedInfo GetQuoteLimitedInfo(Guid QuoteID, bool LoadChildren);

        TormeVex.WorkflowGroupList GetAllWorkflowGroups();

        /// <summary>The client's extra field number Field (1 to 25); empty when it has none.</summary>
        string GetClientExtraField(Guid ClientID, int Field);

        /// <summary>The shipping branches set to the product group, first the one to use.</summary>
        System.Collections.Generic.List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName);

        /// <summary>The publish version of the brand in the PK version; -1 when none is known.</summary>
        int GetPublishVersion(int brandID, int pkVersion);

        /// <summary>The user's clients (NameGUID) by name; a manufacturer's are all clients.</summary>
        System.Collections.ArrayList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID);

        TormeVex.POLineItemStatusCodeList GetPOHeaderStatusCodes();

        TormeVex.Brands.CPBrandList GetAllBrands(bool ActiveBrandsOnly);

        /// <summary>The brand's name in the PK version of the configurator type; empty when it has none there.</summary>
        string GetBrandName(int ConfiguratorType, int PKVersion, int BrandID);

        /// <summary>The configurator's type; 0 when no configurator has the ID.</summary>
        TormeVex.ConfiguratorTypes GetConfiguratorType(Guid ConfiguratorID);

        /// <summary>The pricing profile with its preferences; null when there is none with that ID.</summary>
        TormeVex.Preferences.PricingProfile GetPricingProfile(int ProfileID);
    }
}
