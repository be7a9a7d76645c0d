/*
 * Adds configurator, PK vendor, brand and client members to the fake quote store so that it
 * satisfies the data access interface. Every method here throws NotSupportedException, so any use
 * of them during a scheduler test fails at once instead of returning made-up data.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Brands;
using WeltaRia.WebCommon;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's PK and client members (CallOldParadigm's CallConfigurator asks for them); the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public ConfiguratorStruct GetVersionInfo(Guid VersionID) => throw new NotSupportedException();
        /// <summary>
        /// This overload, which picks the configurator classes to load, throws just as the
        /// single-argument form does.
        /// </summary>
        public ConfiguratorStruct GetVersionInfo(Guid VersionID, ConfiguratorClasses ClassToLoad) => throw new NotSupportedException();
        public ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID) => throw new NotSupportedException();
        public ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK) => throw new NotSupportedException();
        public Guid GetVersionID(int PKVersion, ConfiguratorTypes type) => throw new NotSupportedException();
        public Dictionary<int, int> GetBrandPKVersions(int ConfiguratorType, int PKVersion) => throw new NotSupportedException();
        public bool PKBrandHasDLLListFile(Guid ConfiguratorID, int PKVersion, int BrandID) => throw new NotSupportedException();
        public TransformationPKInfoList GetTransformationPKInfo() => throw new NotSupportedException();
        public PKVendorList GetActivePKVendors(bool OnlyUsingClientDB) => throw new NotSupportedException();
        public ZALDETIA.IDataAccess.IDataAccess GetPKVendorDataAccess(PKVendor vendor) => throw new NotSupportedException();
        public Dictionary<int, Guid> GetPKVendorClientIDs(Guid clientID) => throw new NotSupportedException();
        public Dictionary<int, Guid> GetPKVendorClientShipIDs(Guid clientShipID) => throw new NotSupportedException();
        public Guid GetIDForDefaultShippingAddress(Guid clientID) => throw new NotSupportedException();
        public VersionFilterRuleList GetBrandVersionFilteringRules(Guid ClientID, VersionType RuleType) => throw new NotSupportedException();
        /// <summary>
        /// The client information call takes the shipping, effective date, warranty and forced
        /// promotion inputs, yet throws before reading any of them.
        /// </summary>
        public ClientInformationPassedToConfigurator GetClientInformationPassedToConfigurator(Guid ClientID, Guid ClientShippingID, bool GetClientShippingInfo,
            DateTime EffectiveDate, bool LoadWarranties, List<int> forcedPromotions) => throw new NotSupportedException();
        /// <summary>
        /// This is the only member in this part that returns a value: reading it gives false rather
        /// than an exception.
        /// </summary>
        public bool CatalogVersionFilteringRulesEnabled => false;
    }
}
