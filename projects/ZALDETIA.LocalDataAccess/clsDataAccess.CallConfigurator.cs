using System;
using System.Collections.Generic;
using System.Data.Common;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia.WebCommon;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// What CallConfigurator asks of the local store: the PK versions installed on this machine
    /// (the Configurators and Versions tables; each version's folder is its WorkingPath, its local database type and compiled PK type), their brands (BrandVersions), the PK vendors and the clients.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The server's transformation releases, which the local store keeps; created on the first read when missing, as the reports' table (WeltaRia.Data's reader of the client database creates it the same way).</summary>
        public const string cTransformationPKInfoTable = "CREATE TABLE IF NOT EXISTS TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased DATETIME)";

        private const string VersionSelect = "SELECT Versions.VersionID, Versions.ConfiguratorID, Versions.PKVersion, Versions.IncrementalPKType, Versions.WorkingPath, Configurators.ConfiguratorType, " +
            "Configurators.ConfiguratorName, Configurators.AssemblyName, Configurators.ClassName, Versions.* FROM Versions INNER JOIN Configurators ON Configurators.ConfiguratorID = Versions.ConfiguratorID";

        /// <summary>A column the autoloader writes only where the store's Versions table has it (AutoloaderLib): 0 when it has not.</summary>
        private static int OptionalVersionColumn(DbDataReader reader, string name)
        {
            for (int i = 9; i < reader.FieldCount; i++)
                if (string.Equals(reader.GetName(i), name, StringComparison.OrdinalIgnoreCase))
                    return reader.IsDBNull(i) ? 0 : Convert.ToInt32(reader[i]);
            return 0;
        }

        private List<ConfiguratorStruct> ReadVersions(string where, params object[] nameValues)
        {
            List<ConfiguratorStruct> versions = new List<ConfiguratorStruct>();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command(VersionSelect + where, connection, nameValues))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                        versions.Add(new ConfiguratorStruct
                        {
                            Version = new Guid(reader[0].ToString()),
                            ConfiguratorID = new Guid(reader[1].ToString()),
                            PKVersion = Convert.ToInt32(reader[2]),
                            IncrementalPKType = Convert.ToInt32(reader[3]),
                            WorkingPath = reader[4].ToString(),
                            ConfiguratorType = Convert.ToInt32(reader[5]),
                            ConfiguratorName = reader[6].ToString(),
                            AssemblyName = reader[7].ToString(),
                            ClassName = reader[8].ToString(),
                            LocalDataAccessType = OptionalVersionColumn(reader, "LocalDataAccessType"),
                            CompiledPKDLLType = OptionalVersionColumn(reader, "CompiledPKDLLType")
                        });
                }
            }
            return versions;
        }

        /// <summary>
        /// The installed version with the ID; when it is not on this machine an empty one (no version or
        /// configurator ID), as the server gives it and CallConfigurator's and PK testing's callers read it.
        /// </summary>
        public ConfiguratorStruct GetVersionInfo(Guid VersionID)
        {
            List<ConfiguratorStruct> versions = ReadVersions(" WHERE Versions.VersionID = @VersionID", "@VersionID", VersionID.ToString());
            return versions.Count == 0 ? new ConfiguratorStruct() : versions[0];
        }

        public ConfiguratorStruct GetVersionInfo(Guid VersionID, ConfiguratorClasses ClassToLoad)
        {
            ConfiguratorStruct version = GetVersionInfo(VersionID);
            version.ClassToLoad = ClassToLoad;
            return version;
        }

        /// <summary>The configurator's installed version with the highest PK version; null when none is.</summary>
        public ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID)
        {
            ConfiguratorStruct newest = null;
            foreach (ConfiguratorStruct version in ReadVersions(" WHERE Versions.ConfiguratorID = @ConfiguratorID", "@ConfiguratorID", ConfiguratorID.ToString()))
                if (newest == null || version.PKVersion > newest.PKVersion)
                    newest = version;
            return newest;
        }

        /// <summary>The form RunUnitTestTemplate and PKTestAutomation call; as with GetAllConfigurators, the local store's released versions are all there is.</summary>
        public ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID, bool IncludeTestPK, bool IncludeOtherVendors)
        {
            return GetNewestVersion(ConfiguratorID);
        }

        /// <summary>The newest installed version of each configurator. The local store holds released PK versions only.</summary>
        public ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK)
        {
            Dictionary<Guid, ConfiguratorStruct> newest = new Dictionary<Guid, ConfiguratorStruct>();
            foreach (ConfiguratorStruct version in ReadVersions(""))
                if (!newest.TryGetValue(version.ConfiguratorID, out ConfiguratorStruct known) || version.PKVersion > known.PKVersion)
                    newest[version.ConfiguratorID] = version;
            ConfiguratorStructList configurators = new ConfiguratorStructList();
            configurators.AddRange(newest.Values);
            return configurators;
        }

        public ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK, bool IncludeOtherVendors)
        {
            return GetAllConfigurators(IncludeTestPK);
        }

        /// <summary>The ID of the installed version of the type and PK version; Guid.Empty when none is.</summary>
        public Guid GetVersionID(int PKVersion, ConfiguratorTypes type)
        {
            List<ConfiguratorStruct> versions = ReadVersions(" WHERE Versions.PKVersion = @PKVersion AND Configurators.ConfiguratorType = @ConfiguratorType",
                "@PKVersion", PKVersion, "@ConfiguratorType", (int)type);
            return versions.Count == 0 ? Guid.Empty : versions[0].Version;
        }

        /// <summary>Whether the PK version is installed and, when brands are named, holds each of them.</summary>
        public bool CheckForPKVersion(Guid ConfiguratorID, int PKVersion, bool ShowProgress, bool CheckFiles, List<int> BrandIDs)
        {
            List<ConfiguratorStruct> versions = ReadVersions(" WHERE Versions.ConfiguratorID = @ConfiguratorID AND Versions.PKVersion = @PKVersion",
                "@ConfiguratorID", ConfiguratorID.ToString(), "@PKVersion", PKVersion);
            if (versions.Count == 0)
                return false;
            Dictionary<int, int> brands = GetBrandPKVersions(versions[0].ConfiguratorType, PKVersion);
            return BrandIDs == null || BrandIDs.TrueForAll(brands.ContainsKey);
        }

        /// <summary>The brands of the PK version with each one's own PK version.</summary>
        public Dictionary<int, int> GetBrandPKVersions(int ConfiguratorType, int PKVersion)
        {
            Dictionary<int, int> brands = new Dictionary<int, int>();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT BrandID, BrandPKVersion FROM BrandVersions WHERE ConfiguratorType = @ConfiguratorType AND PKVersion = @PKVersion",
                    connection, new object[] { "@ConfiguratorType", ConfiguratorType, "@PKVersion", PKVersion }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                        brands[Convert.ToInt32(reader[0])] = reader.IsDBNull(1) ? PKVersion : Convert.ToInt32(reader[1]);
                }
            }
            return brands;
        }

        /// <summary>Whether the brand's DLL list came with the installed PK version (its BrandVersions row).</summary>
        public bool PKBrandHasDLLListFile(Guid ConfiguratorID, int PKVersion, int BrandID)
        {
            return CheckForPKVersion(ConfiguratorID, PKVersion, false, false, new List<int> { BrandID });
        }

        /// <summary>The brands' transformation releases (the rows marked so), as the server lists them.</summary>
        public TransformationPKInfoList GetTransformationPKInfo()
        {
            TransformationPKInfoList result = new TransformationPKInfoList();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                {
                    using (DbCommand create = Command(cTransformationPKInfoTable, connection, new object[0]))
                        create.ExecuteNonQuery();
                    using (DbCommand command = Command("SELECT PKVersion, BrandID, IsTransformationRelease, DateReleased FROM TransformationPKInfo WHERE IsTransformationRelease <> 0", connection, new object[0]))
                    using (DbDataReader reader = command.ExecuteReader())
                        while (reader.Read())
                            result.Add(new TransformationPKInfo { PKVersion = Convert.ToInt32(reader[0]), BrandID = Convert.ToInt32(reader[1]),
                                IsTransformationRelease = Convert.ToBoolean(reader[2]), DateReleased = Convert.ToDateTime(reader[3]) });
                }
            }
            return result;
        }

        public PKVendorList GetActivePKVendors(bool OnlyUsingClientDB)
        {
            return clsDataAccessStatic.GetActivePKVendors(m_sDatabasePath, OnlyUsingClientDB);
        }

        /// <summary>A vendor's client database is on its server only: the local store has none to hand on.</summary>
        public IDataAccess.IDataAccess GetPKVendorDataAccess(PKVendor vendor)
        {
            return null;
        }

        /// <summary>The local store maps no client to a PK vendor's own clients.</summary>
        public Dictionary<int, Guid> GetPKVendorClientIDs(Guid clientID)
        {
            return new Dictionary<int, Guid>();
        }

        public Dictionary<int, Guid> GetPKVendorClientShipIDs(Guid clientShipID)
        {
            return new Dictionary<int, Guid>();
        }

        public Guid GetIDForDefaultShippingAddress(Guid clientID)
        {
            return Guid.Empty;
        }

        /// <summary>Version filtering rules are kept on the server; the local store filters nothing.</summary>
        public VersionFilterRuleList GetBrandVersionFilteringRules(Guid ClientID, VersionType RuleType)
        {
            return new VersionFilterRuleList();
        }

        public bool CatalogVersionFilteringRulesEnabled
        {
            get { return false; }
        }

        /// <summary>The client as the configurator takes it: its ID and integration IDs from the Clients table.</summary>
        public ClientInformationPassedToConfigurator GetClientInformationPassedToConfigurator(Guid ClientID, Guid ClientShippingID, bool GetClientShippingInfo,
            DateTime EffectiveDate, bool LoadWarranties, List<int> forcedPromotions)
        {
            ClientInfo client = new ClientInfo { ClientID = ClientID, Groupings = new ClientGroupingList() };
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT IntegrationID FROM Clients WHERE ClientID = @ClientID", connection, new object[] { "@ClientID", ClientID }))
                {
                    object integrationID = command.ExecuteScalar();
                    client.IntegrationID = integrationID == null || integrationID is DBNull ? null : integrationID.ToString();
                }
            }
            return new ClientInformationPassedToConfigurator { ClientInfo = client };
        }

        /// <summary>The brands the user may quote: all when the user has no UsersToBrands rows.</summary>
        public void GetUserBrandAccess(Guid UserID, out bool HasAllBrandAccess, out List<int> BrandsAllowed)
        {
            BrandsAllowed = new List<int>();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT BrandID FROM UsersToBrands WHERE UserID = @UserID", connection, new object[] { "@UserID", UserID }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                        BrandsAllowed.Add(Convert.ToInt32(reader[0]));
                }
            }
            HasAllBrandAccess = BrandsAllowed.Count == 0;
        }

        /// <summary>The centralized product filter rules are kept on the server; the local store holds none.</summary>
        public CentralizedProductFilterRuleSets LoadCentralizedProductFilterSets(Guid? clientID, ClientGroupingList clientGroupings, int? version = null)
        {
            return new CentralizedProductFilterRuleSets();
        }

        /// <summary>Marks the installed version as used now (LastAccessed), so that the autoloader keeps it.</summary>
        public void UpdatePKLastAccessed(Guid VersionID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("UPDATE Versions SET LastAccessed = @Now WHERE VersionID = @VersionID", connection,
                    new object[] { "@Now", DateTime.Now, "@VersionID", VersionID.ToString() }))
                    command.ExecuteNonQuery();
            }
        }
    }
}
