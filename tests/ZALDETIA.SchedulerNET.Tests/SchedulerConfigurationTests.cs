/*
 * Writes scheduler settings into a fresh temporary folder and checks how SchedulerConfiguration
 * reads them. The encrypted scheduler.config.enc is the base, a plain schedulerIP.config overrides
 * the attributes it holds, and a connection string passed to the constructor outlives Clone. Each
 * test deletes its folder in finally, whether or not it passes.
 */
using System;
using System.IO;
using TormeVex.Security;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class SchedulerConfigurationTests
    {
        [Fact]
        public void TheEncryptedFileIsReadWithThePlainFileOverItAndDealerManufacturingForcesItsSwitches()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config BinsPerCart=\"12\" StartingBinNumber=\"5\" BranchFiltering=\"false\" EnableDealerManufacturing=\"true\" /></scheduler>",
                    Path.Combine(folder, "scheduler.config.enc"));
                // Only BinsPerCart is repeated in the plain file, so its 20 beats the encrypted
                // 12, while StartingBinNumber 5 comes from the encrypted file alone.
                File.WriteAllText(Path.Combine(folder, "schedulerIP.config"), "<scheduler><config BinsPerCart=\"20\" /></scheduler>");

                SchedulerConfiguration config = new SchedulerConfiguration(folder, "");

                Assert.Equal(20, config.BinsPerCart);
                Assert.Equal(5, config.StartingBinNumber);
                // The encrypted file says BranchFiltering is false, yet it is expected true
                // because EnableDealerManufacturing is on.
                Assert.True(config.BranchFiltering);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ACloneKeepsTheFENMEROConnectionOverride()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config FENMEROConnectionString=\"Data Source=file\" /></scheduler>",
                    Path.Combine(folder, "scheduler.config.enc"));

                SchedulerConfiguration clone = new SchedulerConfiguration(folder, "", "Data Source=override").Clone();

                // EndsWith rather than Equal lets the stored string carry more text before the
                // override.
                Assert.EndsWith("Data Source=override", clone.FENMEROConnectionString);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
