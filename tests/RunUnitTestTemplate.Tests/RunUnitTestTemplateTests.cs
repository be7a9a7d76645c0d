using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.Brands;
using TormeVex.PKConformanceRules;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.LocalDataAccess;

namespace RunUnitTestTemplate.Tests
{
    public class RunUnitTestTemplateTests
    {
        /// <summary>
        /// Runs Main as its start does, over a local database beside it that holds a PK version, with
        /// the given arguments and standard input; returns the log it wrote.
        /// </summary>
        private static string RunMain(string[] args, string input)
        {
            Assembly program = typeof(RunUnitTestTemplate).Assembly;
            string folder = Path.GetDirectoryName(program.Location);
            string database = Path.Combine(folder, "Braberen.sdf");
            string log = Path.Combine(folder, "RunUnitTestTemplate.log");
            string current = Directory.GetCurrentDirectory();
            TextReader stdin = Console.In;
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
                        "INSERT INTO Configurators VALUES (@ConfiguratorID, @ConfiguratorType, 'PK', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES (@VersionID, @ConfiguratorID, 100, 2, 'PK100');";
                    foreach (var value in new Dictionary<string, object> { { "@ConfiguratorID", configuratorID.ToString() }, { "@ConfiguratorType", (int)ConfiguratorTypes.PK }, { "@VersionID", Guid.NewGuid().ToString() } })
                    {
                        DbParameter parameter = command.CreateParameter();
                        parameter.ParameterName = value.Key;
                        parameter.Value = value.Value;
                        command.Parameters.Add(parameter);
                    }
                    command.ExecuteNonQuery();
                }
                Console.SetIn(new StringReader(input));
                program.GetType("RunUnitTestTemplate.RunUnitTestTemplate")
                    .GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { args });
                return File.ReadAllText(log);
            }
            finally
            {
                Console.SetIn(stdin);
                Directory.SetCurrentDirectory(current);
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                File.Delete(database);
                File.Delete(log);
            }
        }

        /// <summary>
        /// With no arguments Main prompts for the template ID, brand and report option on standard
        /// input, and refuses a template ID that is not a number before any server call.
        /// </summary>
        [Fact]
        public void MainPromptsForItsParametersThenRefusesATemplateIDThatIsNotANumber()
        {
            string log = RunMain(new string[0], "five\n\n\n\n");
            Assert.Contains("Begin RunUnitTestTemplate process.", log);
            Assert.Contains("Unit test template ID must be provided in integer format.", log);
            Assert.Contains("End RunUnitTestTemplate process.", log);
            Assert.DoesNotContain("Exception", log);
        }

        /// <summary>One argument is too few: Main says so and stops.</summary>
        [Fact]
        public void MainRefusesASingleArgument()
        {
            string log = RunMain(new[] { "7" }, string.Empty);
            Assert.Contains("Invalid arguments specified. Please see the documentation.", log);
            Assert.DoesNotContain("Exception", log);
        }

        /// <summary>
        /// With a template ID and a brand, Main reads the template from the ParadigmPlus server; no server
        /// answers here, so the data access's error is logged and no report is sent.
        /// </summary>
        [Fact]
        public void MainWithGoodArgumentsReachesTheServerForTheTemplate()
        {
            string log = RunMain(new[] { "7", "0", "false" }, string.Empty);
            Assert.DoesNotContain("must be provided", log);
            Assert.Contains("at WeltaRia.UnitTestRemoteDataAccess.Initialize", log);
            Assert.Contains("End RunUnitTestTemplate process.", log);
        }

        /// <summary>
        /// The report leaves the passed cases out unless they are asked for, and names each case's
        /// window set and width, or its quick code.
        /// </summary>
        [Fact]
        public void TheReportHoldsTheCasesThatFailedAndThePassedOnlyWhenAsked()
        {
            UnitTestOptions template = new UnitTestOptions { Name = "Nightly" };
            template.WindowSets = new List<WindowSetData>
            {
                new WindowSetData { WSID = 12, Name = "Casement", NumberWide = 2 },
                new WindowSetData { IsQuickCode = true, QuickCodeID = "QC1", Name = "QC1 - Picture" },
            };
            RunUnitTestLogic logic = new RunUnitTestLogic(template, null, null);
            List<DataRowInfo> rows = logic.GetUnitTestDataRows();
            rows[0].Status = RuleRunStatuses.Failed;
            rows[0].Message = "Width too small";
            rows[1].Status = RuleRunStatuses.Passed;

            string failedOnly = logic.GenerateReportXML(RunUnitTestLogic.GetReportData(rows, false));
            Assert.Contains("Name=\"Casement\" QuickCode=\"\" WindowSetID=\"12\" NumberWide=\"2\"", failedOnly);
            Assert.Contains("Message=\"Width too small\"", failedOnly);
            Assert.DoesNotContain("QC1", failedOnly);
            Assert.Contains("QuickCode=\"QC1\" WindowSetID=\"\"", logic.GenerateReportXML(RunUnitTestLogic.GetReportData(rows, true)));
        }
    }
}
