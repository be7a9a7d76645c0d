using System;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>The PK version's DLL list that the PK test harness reads from the local store before it builds a configurator.</summary>
    public class PKVersionXMLTests : IDisposable
    {
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void PKVersionXMLIsTheAutoloadersRowForTypeAndVersion()
        {
            db.Execute("CREATE TABLE PKDLLList (ID INT, ConfiguratorType INT, PKVersion INT, DLLListXML TEXT)");
            db.Execute("INSERT INTO PKDLLList (ID, ConfiguratorType, PKVersion, DLLListXML) VALUES (1, 0, 100, '<a/>'), (2, 1, 100, '<b/>'), (3, 0, 101, NULL)");
            clsDataAccess access = db.Open();

            Assert.Equal("<b/>", access.GetPKVersionXML(1, 100));
            // No XML, or no row, gives an empty list.
            Assert.Equal(string.Empty, access.GetPKVersionXML(0, 101));
            Assert.Equal(string.Empty, access.GetPKVersionXML(0, 102));
        }

        /// <summary>
        /// The table the harness's read makes where the local database has none takes the lists the
        /// Autoloader records later (AutoloaderLib's UpdateConfiguratorPKDLLList, keyed by ID), a PK version's second list
        /// replacing its first.
        /// </summary>
        [Fact]
        public void TheTableTheHarnessMakesTakesTheAutoloadersLists()
        {
            string braberen = db.Folder + "Braberen.sdf";
            clsDataAccess access = new clsDataAccess(TormeVex.Brands.BrandDatabaseType.SqlLite, braberen, db.Folder, db.UserID, new ZALDETIA.ApplicationConfiguration.LocalDataAccessConfiguration(), new CacheOptions());
            Assert.Equal(string.Empty, access.GetPKVersionXML(22, 5));
            Guid configuratorID = Guid.NewGuid();
            using (var connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + braberen))
            {
                connection.Open();
                new System.Data.SQLite.SQLiteCommand("CREATE TABLE Configurators (ConfiguratorID uniqueidentifier PRIMARY KEY, ConfiguratorType int); INSERT INTO Configurators VALUES ('" + configuratorID + "', 22)", connection).ExecuteNonQuery();
            }
            AutoloaderLib.AutoloaderLib autoloader = new AutoloaderLib.AutoloaderLib(db.Folder) { Configurator_ID = configuratorID };

            Assert.True(autoloader.UpdateConfiguratorPKDLLList("<a/>", 5) && autoloader.UpdateConfiguratorPKDLLList("<b/>", 5));
            Assert.Equal("<b/>", access.GetPKVersionXML(22, 5));
        }

        /// <summary>
        /// The DLL list the server gives with the PK version the Autoloader fetches (started as the Scheduler starts it) is the one
        /// the harness reads for that PK version (the run recorded none).
        /// </summary>
        [Fact]
        public void TheHarnessReadsTheDLLListOfThePKTheAutoloaderFetched()
        {
            using (AutoloadedFolder autoloaded = new AutoloadedFolder("<PKDLLList><PKDLLInfoList><PKDLLInfo Name=\"PK12.dll\" /></PKDLLInfoList></PKDLLList>"))
            {
                Assert.Equal(0, autoloaded.ExitCode);
                clsDataAccess access = new clsDataAccess(TormeVex.Brands.BrandDatabaseType.SqlLite, System.IO.Path.Combine(autoloaded.Root, "Braberen.sdf"), autoloaded.Root, db.UserID,
                    new ZALDETIA.ApplicationConfiguration.LocalDataAccessConfiguration(), new CacheOptions());
                Assert.Equal("<PKDLLInfoList><PKDLLInfo Name=\"PK12.dll\" /></PKDLLInfoList>", access.GetPKVersionXML((int)TormeVex.ConfiguratorTypes.PK, 12));
            }
        }
    }
}
