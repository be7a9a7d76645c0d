/*
 * Runs AddNewConfigurator twice against a local web service and checks that the local SQLite
 * database ends with one Versions row. The test folder gets a WebServices data folder with one
 * user and one configurator, a blank database copied from the test's output folder, and a config
 * pointing at a free local port. The service starts on that port before the library parses the
 * config and picks its update server. Disposing the listener stops the service before the database
 * is opened for the count.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Net;
using Xunit;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class ConfiguratorTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "configurators_" + Guid.NewGuid().ToString("N"));

        public ConfiguratorTests()
        {
            // Creating the WebServices subfolder also creates the root folder.
            Directory.CreateDirectory(Path.Combine(m_sRoot, "WebServices"));
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        /// <summary>
        /// A configurator added again, whose version row the local database already holds, keeps that
        /// one row: AddNewConfigurator looks the row up by the server's version ID.
        /// </summary>
        [Fact]
        public void AddNewConfigurator_Again_KeepsItsOneVersionRow()
        {
            Guid configuratorID = Guid.NewGuid();
            string data = Path.Combine(m_sRoot, "WebServices");
            File.WriteAllText(Path.Combine(data, "Users.xml"), "<Users><User Name=\"demo\" Password=\"secret\" ID=\"" + Guid.NewGuid() + "\" /></Users>");
            File.WriteAllText(Path.Combine(data, "Configurators.xml"), "<Configurators><Configurator ID=\"" + configuratorID + "\" Name=\"Windows\" Type=\"5\" VersionID=\""
                + Guid.NewGuid() + "\" Version=\"4\" WorkingPath=\"Configurators\\WN\" PKVersion=\"12\" SecondaryName=\"\" SecondaryClass=\"\" /></Configurators>");
            // BlankBraberen.sdf must sit beside the test binaries. File.Copy throws if
            // Braberen.sdf already exists in the target.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlankBraberen.sdf"), Path.Combine(m_sRoot, "Braberen.sdf"));
            // The same port number is written into the config and given to the listener, so the
            // library reaches this service.
            int port = SoapService.FreePort();
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"), "<autoloader><servers RemoteServer1=\"http://127.0.0.1:" + port
                + "\" AutoloaderService=\"/AutoloaderServices.asmx\" SecureService=\"/SecureServices.asmx\" /></autoloader>");
            using (HttpListener listener = new BaseCampWebServices.Program(data).Start("http://127.0.0.1:" + port + "/"))
            {
                AutoloaderLib lib = new AutoloaderLib(m_sRoot) { Username = "demo", Password = "secret" };
                bool newConfigFile = false;
                lib.ParseConfigFile(m_sRoot, ref newConfigFile);
                lib.Update_Server = lib.PickBestServerForPK(null);
                // The struct's ID, version 4, working path and PK version 12 match the
                // Configurators.xml entry written above.
                ConfiguratorStruct configurator = new ConfiguratorStruct { ConfiguratorID = configuratorID, ConfiguratorNewVersion = 4, WorkingPath = "Configurators\\WN", PKNewVersion = 12 };

                Assert.True(lib.AddNewConfigurator(configurator));
                Assert.True(lib.AddNewConfigurator(configurator));
            }
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sRoot, "Braberen.sdf")))
            {
                connection.Open();
                // SQLite returns COUNT(*) as a long, hence 1L. An int 1 would not equal the boxed
                // value.
                Assert.Equal(1L, new SQLiteCommand("SELECT COUNT(*) FROM Versions", connection).ExecuteScalar());
            }
        }
    }
}
