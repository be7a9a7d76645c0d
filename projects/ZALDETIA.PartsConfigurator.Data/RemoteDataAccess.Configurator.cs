using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.User;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>
    /// Stand-in for the SQL Server parts data access, which no given file holds: the configurator (WeltaRia.Client) makes it when the
    /// parts configurator runs against the server. There is no such server here, so it refuses to start;
    /// LocalDataAccess reads the parts database file.
    /// </summary>
    public class RemoteDataAccess : IDataAccess
    {
        public void Initialize(string sNewDalConnectionString, bool bDebugMode, clsUser oUserObject, PartsAppConfig appConfig, string sUserSecurityXML,
            int BrandID, BrandList oBrands, bool enableBrands, Func<List<int>> fnetCustomAllowedBrand, ClientInfo oClientInfo, DiscountInfoList arrDiscounts, string Token,
            bool vendorPKUsesVendorClients, Dictionary<string, ConfiguratorInfoByPKVendor> configuratorInfoByPKVendorInformation)
        {
            throw new NotSupportedException("No SQL Server parts database is available; the local parts database is used.");
        }

        public Part GetPart(int partID, int AdditionalDataBaseID) { throw NotStarted(); }
        public int GetPKBrandID(int iPartBrandID, int AdditionalDatabaseID) { throw NotStarted(); }
        public string GetPKBrandName(int iPartBrandID, int AdditionalDatabaseID) { throw NotStarted(); }
        public string GetTokenNodeName(int ID) { throw NotStarted(); }
        public int GetAdditionalDataBaseID(int PKBrandID) { throw NotStarted(); }
        public List<int> GetStyleWindowTreeIDs(int ID, int AdditionalDatabaseID) { throw NotStarted(); }
        public List<int> GetProductWindowTreeIDs(int ID, int AdditionalDatabaseID) { throw NotStarted(); }
        public List<int> GetCatalogWindowTreeIDs(int ID, int AdditionalDatabaseID) { throw NotStarted(); }
        public List<int> GetBrandWindowTreeIDs(int ID, int AdditionalDatabaseID) { throw NotStarted(); }
        public DiscountInfoList GetDiscounts(int additionalDatabaseId) { throw NotStarted(); }
        public ClientInfo GetClient(int additionalDatabaseId) { throw NotStarted(); }

        private static Exception NotStarted()
        {
            return new InvalidOperationException("The SQL Server parts data access was not initialized.");
        }
    }
}
