using System;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>The application members ZALDETIA.UpdatePK's EditItemShared calls around a line's edit.</summary>
    public partial class clsApplicationObject
    {
        /// <summary>Reads what the server changed on the quote since it was loaded: its lock (a quote another user or the server holds is read-only here).</summary>
        public void GetQuoteDirtyData(clsQuotation quote)
        {
            if (RemoteDataAccessSQL == null || quote == null)
                return;
            ZALDETIA.IDataAccess.LockReason lockReason = RemoteDataAccessSQL.QuoteLocked(quote.QuotationID);
            if (lockReason == ZALDETIA.IDataAccess.LockReason.Locked || lockReason == ZALDETIA.IDataAccess.LockReason.ServerProcessing)
                quote.ReadOnly = true;
        }

        /// <summary>A client's lines are priced from the customer list price codes when the configuration says so.</summary>
        public bool UseCustomerListPriceCodes(Guid clientID)
        {
            return AppConfig.UseCustomerListPrice && clientID != Guid.Empty;
        }

        /// <summary>
        /// Prices the line's line items from their dealer price at the quote's margin preference (percent of the price);
        /// overridden customer prices stay. No margin preference leaves the prices.
        /// </summary>
        public void UpdateMarginFromQuote(clsLineItemMaster line, clsQuotation quote, bool updateAll, bool useCustomerListPriceCodes)
        {
            if (quote.MarginPctPreference <= 0 || quote.MarginPctPreference >= 100)
                return;
            foreach (clsLineItem item in line.GetAllLineItems())
            {
                if (item.OverrideCustomerPrice || (useCustomerListPriceCodes && item.CustomerListPrice != 0))
                    continue;
                item.CustomerListPrice = item.DealerPrice / (1 - quote.MarginPctPreference / 100.0);
                item.MarginPreferencesSet = true;
            }
        }

        /// <summary>
        /// Whether the line's PK version is older than the latest one of its brand (of the configurator, when the brand has none);
        /// a version the local store gives without its brands' versions reads them as ZALDETIA.CallOldParadigm's SetupBrandPKVersionsAndDLLList does.
        /// </summary>
        public bool LinePKVersionIsNotLatest(Guid clientID, ConfiguratorStruct latestVersion, int brandID, Guid configuratorVersion, int productKnowledgeVersion)
        {
            int latestPK;
            System.Collections.Generic.Dictionary<int, int> brands = latestVersion.BrandPKVersionInformation ?? LocalDataAccess?.GetBrandPKVersions(latestVersion.ConfiguratorType, latestVersion.PKVersion);
            if (brands == null || !brands.TryGetValue(brandID, out latestPK))
                latestPK = latestVersion.PKVersion;
            return productKnowledgeVersion < latestPK;
        }

        /// <summary>The preference groups a configurator session shows for the client: none are kept for a client here.</summary>
        public PreferenceGroupList RetrievePreferenceGroups(Guid clientID, Guid parentClientID)
        {
            return new PreferenceGroupList();
        }
    }
}
