/*
 * Checks how ParadigmPlusAppConfig reads encrypted configurator files from a folder. A brand's
 * file in a MainPK subfolder is laid over the client folder's file and dropped again on leaving
 * the brand. An encrypted file for another program is not read. The cache exclusion list becomes
 * PK types. Each test writes its files with Encryption into a unique temp folder, and Dispose
 * deletes that folder.
 */
using System;
using System.IO;
using TormeVex.Security;
using Xunit;

namespace WeltaRia.Grille.Tests
{
    public class BrandConfigurationTests : IDisposable
    {
        /// <summary>
        /// The folder is not created here; each test creates it before writing files.
        /// </summary>
        private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "BrandConfiguration" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            Directory.Delete(m_sDir, true);
        }

        [Fact]
        public void ABrandsFilesOverlayTheBaseUntilTheBrandIsLeft()
        {
            // The client folder's configuration, and the main brand's in its MainPK folder, as the
            // data access and the configurator switch brands.
            Directory.CreateDirectory(Path.Combine(m_sDir, "MainPK"));
            // The base file sets HideCustomItemButton false, and the main brand's file sets it
            // true; a plain configuratorIP.config sits beside the base file.
            new Encryption().Encrypt("<configurator><config HideCustomItemButton=\"false\" /></configurator>", Path.Combine(m_sDir, "configurator.config.enc"));
            File.WriteAllText(Path.Combine(m_sDir, "configuratorIP.config"), "<configurator><config /></configurator>");
            new Encryption().Encrypt("<configurator><config HideCustomItemButton=\"true\" /></configurator>", Path.Combine(m_sDir, "MainPK", "configurator.config.enc"));
            // The constructor reads the client folder alone, so the base value false applies.
            ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(string.Empty, m_sDir);
            Assert.False(config.HideCustomItemButton);

            // Loading brand 0 lays the MainPK file over the base and records 0 as the loaded
            // brand; -1 goes back to the base value.
            config.LoadConfigurationFile(0);
            Assert.True(config.HideCustomItemButton);
            Assert.Equal(0, config.LoadedBrandID);

            config.LoadConfigurationFile(-1);
            Assert.False(config.HideCustomItemButton);
        }

        [Fact]
        public void AFolderWhoseOnlyEncryptedConfigIsAnotherProgramsKeepsTheDefaults()
        {
            // A copy of bin/: the Scheduler's encrypted config and plain configs, no configurator's.
            Directory.CreateDirectory(m_sDir);
            // The only encrypted file belongs to the scheduler, so its true value must not reach
            // the configurator and the default false stays.
            new Encryption().Encrypt("<scheduler><config HideCustomItemButton=\"true\" /></scheduler>", Path.Combine(m_sDir, "scheduler.config.enc"));
            File.WriteAllText(Path.Combine(m_sDir, "BraberenIP.config"), "<config />");

            ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(string.Empty, m_sDir);

            Assert.False(config.HideCustomItemButton);
        }

        [Fact]
        public void TheCacheExclusionListOfTheConfigurationTakesThePKTypesItFlags()
        {
            Directory.CreateDirectory(m_sDir);
            // The list is comma separated with spaces, and the parsed types keep the listed order.
            new Encryption().Encrypt("<configurator><config PKCacheExclusionList=\"Window, GrilleApp\" /></configurator>", Path.Combine(m_sDir, "configurator.config.enc"));
            File.WriteAllText(Path.Combine(m_sDir, "configuratorIP.config"), "<configurator><config /></configurator>");

            ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(string.Empty, m_sDir);

            Assert.Equal(new[] { TormeVex.PKDLLTypes.Window, TormeVex.PKDLLTypes.GrilleApp }, config.PKCacheExclusion.ToArray());
        }
    }
}
