using System;
using System.Data.Common;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.Brands;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace PKTestAutomation.Tests
{
    public class RunPKAutomationTemplateTests
    {
        /// <summary>
        /// Runs Main as its start does, over a local database beside it that holds a PK version
        /// (Main takes its newest), with the given arguments; returns the log it wrote.
        /// </summary>
        private static string RunMain(string[] args)
        {
            Assembly program = typeof(PKAutomationHelper).Assembly;
            string folder = Path.GetDirectoryName(program.Location);
            string database = Path.Combine(folder, "Braberen.sdf");
            string log = Path.Combine(folder, "RunPKTestTemplate.log");
            string current = Directory.GetCurrentDirectory();
            File.Delete(log);
            try
            {
                clsDataAccess localData = new clsDataAccess(BrandDatabaseType.SqlLite, database, folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
                using (DbConnection connection = localData.GetDBConnection())
                using (DbCommand command = connection.CreateCommand())
                {
                    Guid configuratorID = Guid.NewGuid();
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES (@Configurator, @Type, 'PK', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES (@Version, @Configurator, 100, 2, 'PK100');";
                    DBFactory.AddParameterGuid(command, "@Configurator", configuratorID, DataProviderType.SQLite);
                    DBFactory.AddParameterInt32(command, "@Type", (int)ConfiguratorTypes.PK);
                    DBFactory.AddParameterGuid(command, "@Version", Guid.NewGuid(), DataProviderType.SQLite);
                    command.ExecuteNonQuery();
                }

                program.GetType("PKTestAutomation.RunPKAutomationTemplate")
                    .GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { args });
                return File.ReadAllText(log);
            }
            finally
            {
                Directory.SetCurrentDirectory(current);
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                File.Delete(database);
                File.Delete(log);
            }
        }

        /// <summary>
        /// Main makes the application object over the local database beside it, then refuses a
        /// template ID that is not a number, or none at all, before any server call.
        /// </summary>
        [Fact]
        public void MainSetsUpOverTheLocalDatabaseThenRefusesATemplateIDThatIsNotANumberOrNone()
        {
            string text = RunMain(new[] { "five" });
            Assert.Contains("The PK Automation process has begun.", text);
            Assert.Contains("must be provided in Integer format", text);
            Assert.Contains("The PK automation process is complete.", text);
            Assert.DoesNotContain("Exception", text);

            text = RunMain(new string[0]);
            Assert.Contains("A conformance rule test template was not specified.", text);
            Assert.Contains("The PK automation process is complete.", text);
            Assert.DoesNotContain("Exception", text);
        }

        /// <summary>
        /// With a template ID, Main reads the template through the server data access; no SQL Server
        /// answers here, so its error is logged and no mail is sent.
        /// </summary>
        [Fact]
        public void MainWithATemplateIDReachesTheServerForTheTemplate()
        {
            string text = RunMain(new[] { "7" });
            Assert.DoesNotContain("must be provided", text);
            Assert.Contains("at ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL.GetPKTestTemplate", text);
            Assert.Contains("The PK automation process is complete.", text);
        }
    }
}
