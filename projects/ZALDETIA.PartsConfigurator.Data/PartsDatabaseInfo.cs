using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>
    /// One parts database: how to reach it, its schema level, which additional database it is,
    /// and the client and discounts that its parts are priced for.
    /// </summary>
    public class PartsDatabaseInfo
    {
        public PartsDatabaseInfo()
        {
            AdditionalDatabaseID = Part.ADDITIONAL_DB_ID_FOR_MAIN_PARTS_DB;
        }

        public string DatabaseConnectionString { get; set; }
        public DataProviderType? DataProviderType { get; set; }
        public string PKVendor { get; set; }
        public int AdditionalDatabaseID { get; set; }
        public PartSchemaVersion SchemaVersion { get; set; }
        public ClientInfo ClientInfo { get; private set; }
        public DiscountInfoList Discounts { get; private set; }
        public List<int> BrandExclusionsForClientGrouping { get; set; }
        public bool LoadedBrandExclusionForClientGrouping { get; set; }

        public bool HasSchema(PartSchemaVersion version)
        {
            return SchemaVersion >= version;
        }

        /// <summary>
        /// A vendor's database, where the vendor's PK uses the vendor's clients, takes the client
        /// and discounts given for its PK vendor; every other database takes the ones given.
        /// </summary>
        public void SetClientInfoAndDiscounts(ClientInfo client, DiscountInfoList discounts, bool vendorPKUsesVendorClients,
            Dictionary<string, ConfiguratorInfoByPKVendor> pkVendorConfiguratorInfoByBackendName)
        {
            ConfiguratorInfoByPKVendor vendorInfo;
            if (vendorPKUsesVendorClients && !string.IsNullOrEmpty(PKVendor) && pkVendorConfiguratorInfoByBackendName != null
                && pkVendorConfiguratorInfoByBackendName.TryGetValue(PKVendor, out vendorInfo) && vendorInfo != null)
            {
                ClientInfo = vendorInfo.ClientInfo;
                Discounts = vendorInfo.Discounts;
            }
            else
            {
                ClientInfo = client;
                Discounts = discounts;
            }
        }
    }
}
