using System;
using System.IO;
using System.Reflection;
using TormeVex;
using WeltaRia;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class UnitTestQuickCodeTests
    {
        /// <summary>
        /// A unit-test template's quick code case (RunUnitTestTemplate's run) is configured by the test PK's configurator
        /// from its code: the request hands the configurator the new line it builds its group on (it had none, so every
        /// quick code case failed).
        /// </summary>
        [Fact]
        public void AUnitTestTemplatesQuickCodeCaseIsConfigured()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                Type brand = typeof(CallConfiguratorTests);
                brand.GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                brand.GetMethod("ExecuteWith", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] {
                    new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(pkRoot, "pk101", "ParadigmPlus.db3")), new object[] { "@ID", Guid.NewGuid().ToString() }, new[] {
                    "CREATE TABLE WindowsetStandards (standardid text, quickcode text, WSID int)",
                    "CREATE TABLE WindowsetStandards2 (standardid text, quickcode text, WSID int, Height real, Width real, numberwide int)",
                    "CREATE TABLE QuickCode (id text, code text, stopatlayout int, Windowsetid int, numberwide int)",
                    "INSERT INTO QuickCode VALUES (@ID, 'DH1', 0, 7, 1)" } });
                // The brand as the test PK (version -1, its pk-1 folder), and its configurator as the template run makes it.
                Directory.Move(Path.Combine(pkRoot, "pk101"), Path.Combine(pkRoot, "pk-1"));
                PKToolsConfig toolsConfig = new PKToolsConfig(PKToolsConfig.PKTools.PKTestHarness);
                PreloadedUserClientQuote preloaded = new PreloadedUserClientQuote();
                preloaded.Load(toolsConfig, null, null, new ZALDETIA.User.clsUser { UserID = Guid.NewGuid() }, Guid.Empty, null, DateTime.Today, null, null);
                IConfigurator configurator = UnitTestHelperRoutines.CreateConfigurator(ConfiguratorDataAccessModes.LocalClosedBraberen, toolsConfig, null,
                    new ConfiguratorStructPP { PKVersion = -1, WorkingPath = pkRoot, PKVersionXML = "" }, 0, preloaded, false, null, CompiledPKDLLTypes.VBNET, null, null,
                    false, true, true, false, DateTime.Today, DateTime.Today, PKDataMethods.OLE, null, false, null, false, default(WebConfiguratorContext));

                object[] arguments = { configurator, new DataRowInfo { IsQuickCode = true, QuickCode = "DH1" }, null };
                bool configured = (bool)typeof(RunUnitTestLogic).GetMethod("RunConfiguration", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(new RunUnitTestLogic(new UnitTestOptions(), null, toolsConfig), arguments);
                Assert.True(configured, (string)arguments[2]);

                // A window set case (the template's WSID and number wide): the configurator sets up and applies each window's
                // grilles through its engine, which the data access hands the window it loads (it had none).
                DataRowInfo windowSetCase = new DataRowInfo { WindowSetID = 7, NumberWide = 1 };
                arguments = new object[] { configurator, windowSetCase, null };
                configured = (bool)typeof(RunUnitTestLogic).GetMethod("RunConfiguration", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(new RunUnitTestLogic(new UnitTestOptions(), null, toolsConfig), arguments);
                Assert.True(configured, (string)arguments[2]);
                // The window holds the brand's engine (its PK's GrilleEngine.dll).
                Assert.Equal("WeltaRia.GrilleEngine.VSAGrilleEngine", ((WindowAndDoorConfigurator)configurator).Windowgroup.WindowSets[0].Windows[0].GrilleEngine.GetType().FullName);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
