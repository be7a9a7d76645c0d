using System;
using System.IO;
using Xunit;

namespace ZALDETIA.PartsConfigurator.Tests
{
    public class PartsAppConfigTests
    {
        [Fact]
        public void LoadsEncryptedConfigWithPlainOverrides()
        {
            string dir = Path.Combine(Path.GetTempPath(), "PartsAppConfigTests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                new TormeVex.Security.Encryption().Encrypt(
                    "<Configurator><Settings SqlServerConnectionString=\"Server=a\" AddPriceAsModifier=\"true\" ConfiguratorType=\" stockunit \" /></Configurator>",
                    Path.Combine(dir, "configurator.config.enc"));
                File.WriteAllText(Path.Combine(dir, "configuratorIP.config"), "<Configurator><Settings SqlServerConnectionString=\"Server=127.0.0.1\" /></Configurator>");

                PartsAppConfig config = new PartsAppConfig(false, dir, null);

                Assert.Equal("Server=127.0.0.1", config.SqlSeverConnectionString);
                Assert.True(config.AddPriceAsModifier);
                Assert.Equal(PartConfiguratorBehaviorType.StockUnit, config.PartConfiguratorBehaviorType);
                Assert.Equal("NON STOCK", config.NonStockPartType);
                Assert.Equal(@"C:\Parts\pk5\ParadigmPlusParts.mdb", config.GetPathToUnbrandedPartsDatabase(5, @"C:\Parts"));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
