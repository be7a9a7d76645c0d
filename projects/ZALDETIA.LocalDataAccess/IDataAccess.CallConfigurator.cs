/*
 * Declares what configurator launching asks of either store: installed PK versions and their
 * brands, transformation releases, PK vendors and the client data handed to the configurator. The
 * local store answers the vendor, shipping and filtering members with empty results (a null vendor
 * data access, empty maps, Guid.Empty, no rules, false), so callers must cope with those.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Brands;
using WeltaRia.WebCommon;

namespace ZALDETIA.IDataAccess
{
    /// <summary>What CallConfigurator asks of either store: PK versions, brands, PK vendors and the client's configurator data.</summary>
    public partial interface IDataAccess
    {
        /// <summary>
        /// The local store gives an empty ConfiguratorStruct, not null, for an unknown ID, while
        /// GetNewestVersion gives null.
        /// </summary>
        ConfiguratorStruct GetVersionInfo(Guid VersionID);
        ConfiguratorStruct GetVersionInfo(Guid VersionID, ConfiguratorClasses ClassToLoad);
        ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID);
        ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK);
        /// <summary>
        /// Guid.Empty when no installed version matches.
        /// </summary>
        Guid GetVersionID(int PKVersion, ConfiguratorTypes type);
        Dictionary<int, int> GetBrandPKVersions(int ConfiguratorType, int PKVersion);
        bool PKBrandHasDLLListFile(Guid ConfiguratorID, int PKVersion, int BrandID);
        TransformationPKInfoList GetTransformationPKInfo();
        PKVendorList GetActivePKVendors(bool OnlyUsingClientDB);
        IDataAccess GetPKVendorDataAccess(PKVendor vendor);
        Dictionary<int, Guid> GetPKVendorClientIDs(Guid clientID);
        Dictionary<int, Guid> GetPKVendorClientShipIDs(Guid clientShipID);
        Guid GetIDForDefaultShippingAddress(Guid clientID);
        VersionFilterRuleList GetBrandVersionFilteringRules(Guid ClientID, VersionType RuleType);
        ClientInformationPassedToConfigurator GetClientInformationPassedToConfigurator(Guid ClientID, Guid ClientShippingID, bool GetClientShippingInfo, DateTime EffectiveDate, bool LoadWarranties, List<int> forcedPromotions);
        bool CatalogVersionFilteringRulesEnabled { get; }
    }
}
