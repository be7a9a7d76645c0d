/*
 * Round-trips harness objects through their text forms and drives two harness entry points. A unit
 * test template holding a conformance rule with a decimal parameter is serialized and loaded back.
 * The QA matrix form writes each listed window set as a CSV line, and a user handed to the
 * configurator as serialized text comes back as an object. CreateConfigurator in local mode
 * refuses the test PK's folder while it has no database, then starts once one exists.
 */
using System;
using System.IO;
using TormeVex;
using TormeVex.PKConformanceRules;
using WeltaRia;
using Xunit;
using ZALDETIA.User;

namespace WeltaRia.Client.Tests
{
    public class UnitTestTemplateTests
    {
        [Fact]
        public void TemplateWithConformanceRuleParametersSavesAndLoadsBack()
        {
            UnitTestOptions template = new UnitTestOptions { Name = "Nightly", NumberOfConfigurations = 3 };
            PKConformanceRule rule = new PKConformanceRule { Assembly = "Rules.dll", Class = "MaxWidthRule" };
            // The decimal must come back as exactly 96.5, and it is read back by parameter name.
            rule.Parameters.Add(new PKConformanceRuleParameter { Name = "MaxWidth", Value = 96.5m });
            template.ConformanceRules.Add(rule);

            UnitTestOptions loaded = new UnitTestOptions();
            loaded.LoadSerialization(template.GetSerialization());

            Assert.Equal("Nightly", loaded.Name);
            PKConformanceRule loadedRule = Assert.Single(loaded.ConformanceRules);
            Assert.Equal("MaxWidthRule", loadedRule.Class);
            Assert.Equal(96.5m, loadedRule.Parameters["MaxWidth"]);
        }

        [Fact]
        public void TheHarnessQAMatrixRunWritesEachListedWindowSetAsACsvLineOfItsIDAndName()
        {
            string file = Path.Combine(Path.GetTempPath(), "qamatrix" + Guid.NewGuid().ToString("N") + ".csv");
            try
            {
                using (FormQAMatrix form = new FormQAMatrix(null, new clsUser(), default(ConfiguratorStruct), 0, null, true))
                {
                    System.Windows.Forms.ListView list = (System.Windows.Forms.ListView)form.Controls.Find("listWSID", true)[0];
                    // The first column holds the ID and the second the name; the second name
                    // contains a comma.
                    list.Items.Add(new System.Windows.Forms.ListViewItem(new[] { "12", "Casement" }));
                    list.Items.Add(new System.Windows.Forms.ListViewItem(new[] { "14", "Slider, 2 Lite" }));

                    form.Run(true, true, file, true);
                }

                // A field containing a comma is wrapped in double quotes, so "Slider, 2 Lite"
                // stays one field, while Casement stays bare.
                Assert.Equal(new[] { "12,Casement", "14,\"Slider, 2 Lite\"" }, File.ReadAllLines(file));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void UserHandedToTheConfiguratorAsTextLoadsBack()
        {
            clsUser user = new clsUser { UserID = Guid.NewGuid(), UserName = "tester", Manufacturer = false };
            WindowAndDoorConfigurator configurator = new WindowAndDoorConfigurator();
            // UserObj takes the serialized text and UserObjNoDomain is read back from it, so the
            // ID, the name and the false Manufacturer flag must all survive.
            configurator.UserObj = user.GetSerialization();

            Assert.Equal("tester", configurator.UserObjNoDomain.UserName);
            Assert.Equal(user.UserID, configurator.UserObjNoDomain.UserID);
            Assert.False(configurator.UserObjNoDomain.Manufacturer);
        }

        [Fact]
        public void UnitTestConfiguratorStartsOverTheTestPKsLocalDatabaseAndRefusesAFolderWithout()
        {
            string clientFolder = Path.Combine(Path.GetTempPath(), "unittestpk" + Guid.NewGuid().ToString("N"));
            // Only an empty pk-1 folder exists at first, so the first create has no database to
            // open.
            Directory.CreateDirectory(Path.Combine(clientFolder, "pk-1"));
            try
            {
                PKToolsConfig toolsConfig = new PKToolsConfig(PKToolsConfig.PKTools.PKTestHarness);
                clsUser user = new clsUser { UserID = Guid.NewGuid(), UserName = "tester" };
                PreloadedUserClientQuote preloaded = new PreloadedUserClientQuote();
                preloaded.Load(toolsConfig, null, null, user, Guid.Empty, null, DateTime.Today, null, null);
                // The test PK (version -1) in the client folder's pk-1.
                ConfiguratorStructPP version = new ConfiguratorStructPP { PKVersion = -1, WorkingPath = clientFolder };
                // A Func lets the failing and the succeeding call use identical arguments.
                Func<IConfigurator> create = () => UnitTestHelperRoutines.CreateConfigurator(ConfiguratorDataAccessModes.Local, toolsConfig, null, version, 0, preloaded,
                    false, null, default(CompiledPKDLLTypes), null, null, true, true, true, true, DateTime.MinValue, DateTime.MinValue, PKDataMethods.Unknown, null, false, null, false, default(WebConfiguratorContext));

                // IsType demands that exact exception type; a subclass fails.
                Assert.IsType<MissingTestHarnessLocalDBException>(Assert.ThrowsAny<Exception>(() => create()));

                using (System.Data.SQLite.SQLiteConnection connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(clientFolder, "pk-1", "ParadigmPlus.db3")))
                {
                    connection.Open();
                    using (System.Data.SQLite.SQLiteCommand command = connection.CreateCommand())
                    {
                        // A database holding only the schema table with version 46 is enough for
                        // the configurator to start.
                        command.CommandText = "CREATE TABLE DBSchema (SchemaVersion int); INSERT INTO DBSchema VALUES (46);";
                        command.ExecuteNonQuery();
                    }
                }
                IConfigurator configurator = create();
                Assert.Equal(LocalDataAccessTypes.OLEDB, configurator.LocalDataAccessType);
                Assert.Equal(user.UserID, ((WindowAndDoorConfigurator)configurator).UserObjNoDomain.UserID);
            }
            finally
            {
                // Pools are cleared so no pooled connection keeps the database file open during
                // the delete.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(clientFolder, true);
            }
        }
    }
}
