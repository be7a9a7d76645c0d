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
        public void UserHandedToTheConfiguratorAsTextLoadsBack()
        {
            clsUser user = new clsUser { UserID = Guid.NewGuid(), UserName = "tester", Manufacturer = false };
            WindowAndDoorConfigurator configurator = new WindowAndDoorConfigurator();
            configurator.UserObj = user.GetSerialization();

            Assert.Equal("tester", configurator.UserObjNoDomain.UserName);
            Assert.Equal(user.UserID, configurator.UserObjNoDomain.UserID);
            Assert.False(configurator.UserObjNoDomain.Manufacturer);
        }

        [Fact]
        public void UnitTestConfiguratorLooksForTheLocalBrandDatabase()
        {
            string clientFolder = Path.Combine(Path.GetTempPath(), "unittestpk" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(clientFolder);
            try
            {
                PKToolsConfig toolsConfig = new PKToolsConfig(PKToolsConfig.PKTools.PKTestHarness);
                clsUser user = new clsUser { UserID = Guid.NewGuid(), UserName = "tester" };
                PreloadedUserClientQuote preloaded = new PreloadedUserClientQuote();
                preloaded.Load(toolsConfig, null, null, user, Guid.Empty, null, DateTime.Today, null, null);
                ConfiguratorStructPP version = new ConfiguratorStructPP { PKVersion = -1, WorkingPath = clientFolder };

                Exception error = Assert.ThrowsAny<Exception>(() => UnitTestHelperRoutines.CreateConfigurator(ConfiguratorDataAccessModes.Local, toolsConfig, null, version, 0, preloaded,
                    false, null, default(CompiledPKDLLTypes), null, null, true, true, true, true, DateTime.MinValue, DateTime.MinValue, PKDataMethods.Unknown, null, false, null, false, default(WebConfiguratorContext)));

                Assert.IsType<MissingTestHarnessLocalDBException>(error);
            }
            finally
            {
                Directory.Delete(clientFolder, true);
            }
        }
    }
}
