/*
 * Defines the parts data access the configurator calls. Initialize takes the database location,
 * user, security, brand, client and discount context in one call. The other members then look up
 * parts, PK brand mappings, token names, window tree IDs, discounts and clients, most of them
 * within one additional database ID.
 */
using System.Collections.Generic;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.User;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>The parts configurator's data access: LocalDataAccess reads the parts database file.</summary>
    public interface IDataAccess
    {
        void Initialize(string sNewDalConnectionString, bool bDebugMode, clsUser oUserObject, PartsAppConfig appConfig, string sUserSecurityXML,
            int BrandID, BrandList oBrands, bool enableBrands, System.Func<List<int>> fnetCustomAllowedBrand, ClientInfo oClientInfo, DiscountInfoList arrDiscounts, string Token,
            bool vendorPKUsesVendorClients, Dictionary<string, ConfiguratorInfoByPKVendor> configuratorInfoByPKVendorInformation);
        Part GetPart(int partID, int AdditionalDataBaseID);
        int GetPKBrandID(int iPartBrandID, int AdditionalDatabaseID);
        string GetPKBrandName(int iPartBrandID, int AdditionalDatabaseID);
        /// <summary>
        /// LocalDataAccess returns an empty string when no file with AdditionalDatabaseID 0 holds
        /// the ID.
        /// </summary>
        string GetTokenNodeName(int ID);
        int GetAdditionalDataBaseID(int PKBrandID);
        List<int> GetStyleWindowTreeIDs(int ID, int AdditionalDatabaseID);
        List<int> GetProductWindowTreeIDs(int ID, int AdditionalDatabaseID);
        List<int> GetCatalogWindowTreeIDs(int ID, int AdditionalDatabaseID);
        List<int> GetBrandWindowTreeIDs(int ID, int AdditionalDatabaseID);
        DiscountInfoList GetDiscounts(int additionalDatabaseId);
        ClientInfo GetClient(int additionalDatabaseId);
    }
}
