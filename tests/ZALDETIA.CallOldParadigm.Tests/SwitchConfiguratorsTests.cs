/*
 * Checks that when a configurator's new line ends with a Switch return code, CallConfigurator
 * hands the line to the configurator of the type named on line item 0, which configures it from
 * the quick code in the supplement. The brand's PK database gets quick-code tables with one DH1
 * row. The existing configurators become type 1, and a type 0 configurator pointing at
 * SwitchingConfigurator in this assembly is added with a copied version. The line made through
 * that version must end as window set 7, with the description of the type 1 configurator's unit.
 */
using System;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class SwitchConfiguratorsTests
    {
        [Fact]
        public void AConfiguratorAskingForASwitchHandsTheLineToTheConfiguratorOfTheTypeItNamesOnItsQuickCode()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                // WeltaRia.Client's configurator over the brand, with its quick code DH1, installed as another type (1), which runs in a domain of its own.
                typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                // Only QuickCode gets a row: DH1, stop at layout 0, window set 7, one wide; the
                // two standards tables are created empty.
                Execute(new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkRoot, "pk101", "ParadigmPlus.db3")), new object[] { "@ID", Guid.NewGuid().ToString() },
                    "CREATE TABLE WindowsetStandards (standardid text, quickcode text, WSID int)",
                    "CREATE TABLE WindowsetStandards2 (standardid text, quickcode text, WSID int, Height real, Width real, numberwide int)",
                    "CREATE TABLE QuickCode (id text, code text, stopatlayout int, Windowsetid int, numberwide int)",
                    "INSERT INTO QuickCode VALUES (@ID, 'DH1', 0, 7, 1)");
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeltaRia.Client.dll"), Path.Combine(pkRoot, "WeltaRia.Client.dll"));
                // The window and door configurator (type 0) on the same version, whose new line asks for the switch.
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid switching = Guid.NewGuid();
                // The UPDATE runs before the INSERT, so only the configurators already present
                // become type 1 and the new switching row keeps type 0. The Versions insert copies
                // the existing rows' columns under the new version ID and the switching
                // configurator.
                Execute(localData.GetDBConnection(), new object[] { "@Switching", switching.ToString(), "@ClassName", typeof(SwitchingConfigurator).FullName, "@VersionID", Guid.NewGuid().ToString() },
                    "UPDATE Configurators SET ConfiguratorType = 1",
                    "INSERT INTO Configurators VALUES (@Switching, 0, 'Switching', 'ZALDETIA.CallOldParadigm.Tests.dll', @ClassName)",
                    "INSERT INTO Versions SELECT @VersionID, @Switching, PKVersion, IncrementalPKType, WorkingPath, LocalDataAccessType, CompiledPKDLLType FROM Versions",
                    "INSERT INTO BrandVersions VALUES (1, 101, 0, 101)");
                CallConfigurator callConfigurator = new CallConfigurator(localData.GetNewestVersion(switching), null, localData, null, Guid.Empty, null, null);
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new clsLineItemMaster() };

                // This must be true even though SwitchingConfigurator returns false: the result
                // and wsid 7 hold only if the DH1 switch was carried through.
                Assert.True(callConfigurator.NewLineItemMasterSingle(parameters));
                Assert.Contains("<wsid Value=\"7\"", parameters.LineItemMaster.UnitConfiguration);
                Assert.Equal("Double Hung, White", parameters.LineItemMaster.LineItems[0].Description);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        /// <summary>
        /// Forwards to CallConfiguratorTests' non-public ExecuteWith by reflection; values holds
        /// parameter names and values in alternating order.
        /// </summary>
        private static void Execute(System.Data.Common.DbConnection connection, object[] values, params string[] statements)
        {
            typeof(CallConfiguratorTests).GetMethod("ExecuteWith", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { connection, values, statements });
        }
    }

    /// <summary>
    /// WeltaRia.Client's configurator whose product selection asks for the configurator of type 1 with quick code DH1, as its new
    /// line (CreateNewLIM) hands such a request back: the code, the type on line item 0, and false.
    /// </summary>
    public class SwitchingConfigurator : WindowAndDoorConfigurator
    {
        public override bool NewLineItemMasterSingle(ConfiguratorLineItemMasterParams oParams)
        {
            m_iReturnCode = ConfiguratorReturnCode.Switch;
            m_sReturnCodeSupplement = "DH1";
            // The type the switch goes to travels on line item 0 of the line being made, next to
            // the code left in m_sReturnCodeSupplement.
            oParams.LineItemMaster.AddLineItem(new clsLineItem { ConfiguratorType = (ConfiguratorTypes)1 });
            return false;
        }
    }
}
