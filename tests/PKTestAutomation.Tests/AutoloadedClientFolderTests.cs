using System;
using System.IO;
using System.Reflection;
using Xunit;

namespace PKTestAutomation.Tests
{
    public class AutoloadedClientFolderTests
    {
        /// <summary>
        /// The Autoloader, started as the Scheduler starts it, adds the server's new PK configurator
        /// and fetches its PK; Main, over the local database that run made, takes that PK version as
        /// its newest and goes on to the template ID (it found no PK configurator and stopped on a null reference).
        /// </summary>
        [Fact]
        public void MainTakesThePKConfiguratorTheAutoloaderAdded()
        {
            string root = Path.Combine(Path.GetTempPath(), "autoloaded_" + Guid.NewGuid().ToString("N"));
            string data = root + "_webservices";
            string pk = Path.Combine(data, "Braberen", "Configurators", "PK", "pk12");
            Directory.CreateDirectory(pk);
            Directory.CreateDirectory(Path.Combine(root, "cache"));
            File.WriteAllText(Path.Combine(data, "Users.xml"), "<Users><User Name=\"demo\" Password=\"secret\" ID=\"" + Guid.NewGuid() + "\" /></Users>");
            File.WriteAllText(Path.Combine(data, "Applications.xml"), "<Applications><Application Name=\"Braberen\" InstallName=\"a.txt\" /></Applications>");
            File.WriteAllText(Path.Combine(data, "Braberen", "a.txt"), "a");
            File.WriteAllText(Path.Combine(data, "Configurators.xml"), "<Configurators><Configurator ID=\"" + ZALDETIA.AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID + "\" Name=\"PK\" VersionID=\""
                + Guid.NewGuid() + "\" Version=\"4\" WorkingPath=\"Configurators\\PK\" PKVersion=\"12\" SecondaryName=\"\" SecondaryClass=\"\" Type=\"22\" /></Configurators>");
            using (Ionic.Zip.ZipFile zip = new Ionic.Zip.ZipFile())
            {
                zip.AddEntry("ParadigmPlus.db3", "main");
                zip.Save(Path.Combine(pk, "pk12.zip"));
            }
            int port = SoapService.FreePort();
            File.WriteAllText(Path.Combine(root, "autoloader.config"), "<autoloader><log LogFileName=\"autoloader.log\" /><servers RemoteServer1=\"http://127.0.0.1:" + port
                + "\" AutoloaderService=\"/AutoloaderServices.asmx\" SecureService=\"/SecureServices.asmx\" WebHostingServer=\"http://127.0.0.1:" + port + "\" GlobalCacheLocation=\"" + Path.Combine(root, "cache") + "\" /></autoloader>");
            string folder = Path.GetDirectoryName(typeof(PKAutomationHelper).Assembly.Location);
            foreach (string file in new[] { "BlankBraberen.sdf", "DBSchemaUpdater.xml" })
                File.Copy(Path.Combine(folder, file), Path.Combine(root, file));
            string log = Path.Combine(folder, "RunPKTestTemplate.log");
            string current = Directory.GetCurrentDirectory();
            try
            {
                using (new BaseCampWebServices.Program(data).Start("http://127.0.0.1:" + port + "/"))
                    Assert.Equal(0, new ZALDETIA.Autoloader.Autoloader(root, new[] { "demo", "secret" }).Run());
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                File.Copy(Path.Combine(root, "Braberen.sdf"), Path.Combine(folder, "Braberen.sdf"), true);

                typeof(PKAutomationHelper).Assembly.GetType("PKTestAutomation.RunPKAutomationTemplate").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { new[] { "five" } });

                string text = File.ReadAllText(log);
                Assert.Contains("must be provided in Integer format", text);
                Assert.DoesNotContain("Exception", text);
            }
            finally
            {
                Directory.SetCurrentDirectory(current);
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                File.Delete(Path.Combine(folder, "Braberen.sdf"));
                File.Delete(log);
                Directory.Delete(root, true);
                Directory.Delete(data, true);
            }
        }
    }
}
