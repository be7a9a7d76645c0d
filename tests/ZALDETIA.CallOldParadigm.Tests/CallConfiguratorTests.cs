using System;
using System.Data.Common;
using System.IO;
using TormeVex;
using TormeVex.Brands;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class CallConfiguratorTests
    {
        [Fact]
        public void ConfiguratorOfTheNewestVersionStartsAndRefusesAVersionWithoutBrandVersions()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES ('" + configuratorID + "', 1, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES ('" + Guid.NewGuid() + "', '" + configuratorID + "', 100, 2, 'PK100'), ('" + Guid.NewGuid() + "', '" + configuratorID + "', 101, 2, 'PK101');" +
                        "CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT);" +
                        "CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT);" +
                        "CREATE TABLE UsersToBrands (UserID TEXT, BrandID INT);";
                    command.ExecuteNonQuery();
                }
                ConfiguratorStruct newest = localData.GetNewestVersion(configuratorID);
                Assert.Equal(101, newest.PKVersion);

                CallConfigurator callConfigurator = new CallConfigurator(newest, null, localData, null, Guid.Empty, null, null);
                // The bridge loads 172's configurator from its assembly and starts it; with no brand versions for the
                // PK version the configurator's own start refuses.
                MissingPKException error = Assert.Throws<MissingPKException>(() => callConfigurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 5, null, null));
                Assert.Equal("There are no PK versions.", error.Message);
                Assert.Equal(typeof(WindowAndDoorConfigurator), error.TargetSite.DeclaringType);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ConfiguratorWithBrandVersionsReadsItsPKDatabaseAndRefusesABrandItLacks()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, folder + "BrabeRen.db3", folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                Guid configuratorID = Guid.NewGuid();
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES ('" + configuratorID + "', 1, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES ('" + Guid.NewGuid() + "', '" + configuratorID + "', 100, 2, 'PK100'), ('" + Guid.NewGuid() + "', '" + configuratorID + "', 101, 2, 'PK101');" +
                        "CREATE TABLE BrandVersions (ConfiguratorType INT, PKVersion INT, BrandID INT, BrandPKVersion INT);" +
                        "CREATE TABLE TransformationPKInfo (PKVersion INT, BrandID INT, IsTransformationRelease INT, DateReleased TEXT);" +
                        "CREATE TABLE UsersToBrands (UserID TEXT, BrandID INT);" +
                        "INSERT INTO BrandVersions VALUES (1, 101, 0, 101), (1, 101, 1, 101);";
                    command.ExecuteNonQuery();
                }
                ConfiguratorStruct newest = localData.GetNewestVersion(configuratorID);
                Assert.Equal(101, newest.PKVersion);

                // The PK version's brand database, in the version's folder beside the configurator.
                string pkFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101", "PK101");
                Directory.CreateDirectory(pkFolder);
                System.Data.SQLite.SQLiteConnection.CreateFile(Path.Combine(pkFolder, "ParadigmPlus.db3"));
                newest.LocalDataAccessType = (int)LocalDataAccessTypes.OLEDB;
                CallConfigurator callConfigurator = new CallConfigurator(newest, null, localData, null, Guid.Empty, null, null);
                // Past the brand versions, the configurator finds the version's brand database in its folder and,
                // with no brand 5 in it, takes its own error path.
                MissingPKException error = Assert.Throws<MissingPKException>(() => callConfigurator.CreateCustomUseConfiguratorNoDomain(Guid.Empty, 5, null, null));
                Assert.Equal("The branded PK database for this configuration no longer exists. Brand ID is 5.", error.Message);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                Directory.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101"), true);
            }
        }
    }
}
