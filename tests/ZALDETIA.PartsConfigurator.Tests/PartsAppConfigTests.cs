/*
 * Tests how PartsAppConfig loads from a folder. Settings come from an encrypted
 * configurator.config.enc, a plain configuratorIP.config can override them, and numeric limits
 * parse the same whatever the current culture. Each test uses its own temp folder and deletes it
 * afterwards.
 */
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
                // The encrypted file sets three values; the configurator type is padded with
                // spaces and written in lower case.
                new TormeVex.Security.Encryption().Encrypt(
                    "<Configurator><Settings SqlServerConnectionString=\"Server=a\" AddPriceAsModifier=\"true\" ConfiguratorType=\" stockunit \" /></Configurator>",
                    Path.Combine(dir, "configurator.config.enc"));
                // The plain file repeats only the connection string, and its value wins.
                File.WriteAllText(Path.Combine(dir, "configuratorIP.config"), "<Configurator><Settings SqlServerConnectionString=\"Server=127.0.0.1\" /></Configurator>");

                PartsAppConfig config = new PartsAppConfig(false, dir, null);

                Assert.Equal("Server=127.0.0.1", config.SqlSeverConnectionString);
                Assert.True(config.AddPriceAsModifier);
                // " stockunit " parses to StockUnit, so the value is trimmed and matched without
                // regard to case.
                Assert.Equal(PartConfiguratorBehaviorType.StockUnit, config.PartConfiguratorBehaviorType);
                // Neither file sets NonStockPartType, so it falls back to "NON STOCK".
                Assert.Equal("NON STOCK", config.NonStockPartType);
                // The path is the root folder, then "pk" plus the version number, then the file
                // name: version 5 gives C:\Parts\pk5\ParadigmPlusParts.mdb.
                Assert.Equal(@"C:\Parts\pk5\ParadigmPlusParts.mdb", config.GetPathToUnbrandedPartsDatabase(5, @"C:\Parts"));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void CustomerPricingLimitsReadTheirDecimalPointUnderACommaDecimalLocale()
        {
            string dir = Path.Combine(Path.GetTempPath(), "PartsAppConfigTests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // The culture is saved so the finally block can restore it. CurrentCulture is per
            // thread, so without that it would affect later tests on the same thread.
            System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.CurrentCulture;
            try
            {
                new TormeVex.Security.Encryption().Encrypt(
                    "<Configurator><Settings CustomerPricingMinValue=\"0.5\" CustomerPricingMaxValue=\"1250.75\" /></Configurator>",
                    Path.Combine(dir, "configurator.config.enc"));
                // German formatting uses a comma as its decimal separator, so a culture-dependent
                // parse would misread "1250.75".
                System.Globalization.CultureInfo.CurrentCulture = new System.Globalization.CultureInfo("de-DE");

                PartsAppConfig config = new PartsAppConfig(false, dir, null);

                // Both limits come out as written, so the parse does not follow the current
                // culture.
                Assert.Equal((0.5f, 1250.75f), (config.CustomerPricingMinValue, config.CustomerPricingMaxValue));
            }
            finally
            {
                System.Globalization.CultureInfo.CurrentCulture = culture;
                Directory.Delete(dir, true);
            }
        }
    }
}
