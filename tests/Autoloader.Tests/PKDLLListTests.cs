using System;
using System.Data.SQLite;
using System.IO;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader.Tests
{
    public class PKDLLListTests
    {
        /// <summary>
        /// A PK from the cache records its DLL list, then its dependencies, in the local database made from the
        /// blank (Autoloader's GetPKFilesNew: UpdateConfiguratorPKDLLList, then UpdatePKDependencies), each PK after the
        /// Versions row of the one before; a PK version's list recorded again replaces its first.
        /// </summary>
        [Fact]
        public void APKsDLLListAndDependenciesAreRecordedInANewLocalDatabase()
        {
            string root = Path.Combine(Path.GetTempPath(), "autoloader_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(root);
            string database = Path.Combine(root, "Braberen.sdf");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankBraberen.sdf"), database);
            Guid configuratorID = Guid.NewGuid();
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + database))
            {
                connection.Open();
                new SQLiteCommand("INSERT INTO Configurators (ConfiguratorID, ConfiguratorType) VALUES ('" + configuratorID + "', 22)", connection).ExecuteNonQuery();
            }
            AutoloaderLib.AutoloaderLib lib = new AutoloaderLib.AutoloaderLib(root) { Configurator_ID = configuratorID };
            foreach (int pkVersion in new[] { 5, 6, 6 })
            {
                PKDependencyList dependencies = new PKDependencyList { new PKDependency { ConfiguratorType = 22, PKVersion = pkVersion, BrandID = 3, PKDependentOn = 4 } };
                Assert.True(lib.UpdateConfiguratorPKDLLList("<pk" + pkVersion + "/>", pkVersion) && lib.UpdatePKDependencies(dependencies, pkVersion));
                // Then its Versions row and the configurator's current version, as the Autoloader records them after the list.
                Guid versionID = Guid.NewGuid();
                Assert.True(lib.UpdateLocalDatabaseNewPKVersion(versionID, 1, "W", pkVersion, 0, 0, 0, 0) && lib.UpdateConfiguratorPKVersion(versionID));
            }
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + database))
            {
                connection.Open();
                Assert.Equal("1 5 <pk5/>,2 6 <pk6/>", new SQLiteCommand("SELECT group_concat(ID || ' ' || PKVersion || ' ' || DLLListXML) FROM PKDLLList", connection).ExecuteScalar());
                Assert.Equal("5 3 4,6 3 4", new SQLiteCommand("SELECT group_concat(PKVersion || ' ' || BrandID || ' ' || PKDependency) FROM PKDependencies", connection).ExecuteScalar());
            }
            SQLiteConnection.ClearAllPools();
            Directory.Delete(root, true);
        }
    }
}
