using System;
using System.Data.Common;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.Brands;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class CallConfiguratorAppDomainTests
    {
        [Fact]
        public void ANewLineIsMadeByTheConfiguratorInItsOwnAppDomain()
        {
            WithANewLine((callConfigurator, parameters, folder) =>
            {
                Assert.Contains("<wid Value=\"12\" />", parameters.LineItemMaster.UnitConfiguration);
                Assert.Equal("Double Hung, White", parameters.LineItemMaster.LineItems[0].Description);
                // Its price and PK version come back across the domain with it.
                Assert.Equal(100f, parameters.LineItemMaster.LineItems[0].DealerPrice);
                Assert.Equal(101, parameters.LineItemMaster.PKVersionNumber);
            });
        }

        /// <summary>A line loaded from its unit configuration crosses the domain as its serialization and is made again from that configuration at quantity 1, not run through the stock unit copy.</summary>
        [Fact]
        public void ALineLoadedFromItsUnitConfigurationInItsOwnAppDomainStartsAtQuantityOne()
        {
            WithANewLine((callConfigurator, parameters, folder) =>
            {
                TormeVex.Quotation.clsLineItemMaster line = parameters.LineItemMaster;
                line.Quantity = 5;
                Assert.True(callConfigurator.LoadNewLineItemMasterFromUnitConfig(ref line, Guid.Empty));
                Assert.Equal(1f, line.Quantity);
                Assert.Contains("<wid Value=\"12\" />", line.UnitConfiguration);
            });
        }

        [Fact]
        public void TheBOMTheConfiguratorWritesInItsOwnAppDomainComesBackOnTheLinesSerialization()
        {
            WithANewLine((callConfigurator, parameters, folder) =>
            {
                Guid unit = parameters.LineItemMaster.LineItems[0].LineItemID;
                // The line crosses as its serialization, the configurator fills each item's BOMXML on it and the caller reads it back.
                Assert.Equal("<MultiLevelBillOfMaterials><LineItemBOMs><LineItemBOM Value=\"" + unit + "\" Multi=\"True\"><CommonBOMS /><Windows><Window><BOMS /></Window></Windows></LineItemBOM></LineItemBOMs></MultiLevelBillOfMaterials>", callConfigurator.GenerateBOM(parameters.LineItemMaster));
            });
        }

        [Fact]
        public void ACopyOfALineWhosePKIsGoneFailsWithTheConfiguratorsMessageFromItsOwnAppDomain()
        {
            WithANewLine((callConfigurator, parameters, folder) =>
            {
                // The PK's brand versions are gone: the configurator's start refuses in its domain, and CallConfigurator ends the copy with its message.
                using (DbConnection connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + folder + "BrabeRen.db3"))
                using (DbCommand command = connection.CreateCommand())
                {
                    connection.Open();
                    command.CommandText = "DELETE FROM BrandVersions";
                    command.ExecuteNonQuery();
                }
                WeltaRia.CallConfiguratorCopyParams copy = new WeltaRia.CallConfiguratorCopyParams { LineItemMaster = parameters.LineItemMaster };

                Assert.False(callConfigurator.UpdateLIMForCopy(copy));
                Assert.Equal("There are no PK versions.", copy.ErrorMessage);
            });
        }

        /// <summary>Runs test on the line the configurator made in its own domain for window set 7, in a brand folder removed afterwards.</summary>
        private static void WithANewLine(Action<CallConfigurator, CallConfiguratorNewParams, string> test)
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                CallConfigurator callConfigurator = ConfiguratorInItsOwnDomain(folder, pkRoot);
                CallConfiguratorNewParams parameters = new CallConfiguratorNewParams { LineItemMaster = new TormeVex.Quotation.clsLineItemMaster(), WindowSetID = 7 };
                Assert.True(callConfigurator.NewLineItemMasterFromWindowSetID(parameters), parameters.ErrorMessage);
                test(callConfigurator, parameters, folder);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }

        /// <summary>The brand of the in-domain tests; its version made incremental (not AWX), which takes a domain of its own.</summary>
        private static CallConfigurator ConfiguratorInItsOwnDomain(string folder, string pkRoot)
        {
            typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
            clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
            ConfiguratorStruct version;
            using (DbConnection connection = localData.GetDBConnection())
            using (DbCommand command = connection.CreateCommand())
            {
                command.CommandText = "UPDATE Versions SET IncrementalPKType = @IncrementalPKType";
                ((System.Data.SQLite.SQLiteCommand)command).Parameters.AddWithValue("@IncrementalPKType", (int)IncrementalPKTypes.Incremental);
                command.ExecuteNonQuery();
                command.CommandText = "SELECT ConfiguratorID FROM Configurators";
                version = localData.GetNewestVersion(new Guid((string)command.ExecuteScalar()));
            }
            // The domain's base is the version's working folder, which holds its configurator as installed.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeltaRia.Client.dll"), Path.Combine(pkRoot, "WeltaRia.Client.dll"));
            return new CallConfigurator(version, null, localData, null, Guid.Empty, null, null);
        }
    }
}
