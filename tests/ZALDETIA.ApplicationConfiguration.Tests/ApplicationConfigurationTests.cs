/*
 * Checks how clsApplicationConfiguration reads its settings from two files beside the library's
 * assembly: an encrypted configuration file and a plain IP file. Each test writes both files
 * through Load and then builds a new configuration, so the constructor is what reads them. The
 * class constructor and Dispose delete the files, so one test's settings never reach the next. The
 * tests cover the IP file overriding the encrypted one, settings read under other components'
 * names, a static value pushed onto clsQuotation, paths derived from the environment, and
 * ResourceSchedulingConfiguration built from a loaded configuration.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using TormeVex;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.ApplicationConfiguration.Tests
{
    /// <summary>
    /// clsApplicationConfiguration reads its files beside ApplicationConfiguration.dll, so the
    /// tests that make one run one after another in this class.
    /// </summary>
    public class ApplicationConfigurationTests : IDisposable
    {
        /// <summary>
        /// The files go beside the assembly because the parameterless constructor reads from that
        /// folder. Since every test shares these paths, the tests have to run one after another.
        /// </summary>
        private static readonly string Folder = Path.GetDirectoryName(typeof(clsApplicationConfiguration).Assembly.Location);
        private static readonly string EncryptedFile = Path.Combine(Folder, clsApplicationConfiguration.ConfigFileName);
        private static readonly string IPFile = Path.Combine(Folder, clsApplicationConfiguration.IPConfigFileName);

        public ApplicationConfigurationTests()
        {
            // Clearing the files at construction removes anything an aborted earlier run left
            // behind. File.Delete does nothing when a file is absent.
            Dispose();
        }

        public void Dispose()
        {
            File.Delete(EncryptedFile);
            File.Delete(IPFile);
        }

        /// <summary>
        /// Writes the encrypted text through Encryption and the IP text as plain text. Only then
        /// does it construct the configuration, because the constructor reads the files.
        /// </summary>
        private static clsApplicationConfiguration Load(string sEncrypted, string sIP)
        {
            new Encryption().Encrypt(sEncrypted, EncryptedFile);
            File.WriteAllText(IPFile, sIP);
            return new clsApplicationConfiguration();
        }

        [Fact]
        public void Constructor_ReadsEncryptedConfig_AndIPFileOverridesIt()
        {
            // RemoteServer1 is set in both files, and the assertion expects the IP file's value,
            // so the IP file wins. SecureService is set only in the encrypted file and still comes
            // through.
            clsApplicationConfiguration config = Load(
                "<configuration><servers RemoteServer1=\"http://server\" SecureService=\"SecureServices.asmx\" />" +
                "<config ApplicationName=\"ParadigmPlus\" AllowDataCaching=\"True\" ResourceSchedulingDescriptionToolTipLength=\"40\" ProjectLevelDataForOpportunities=\"True\" />" +
                "<TouchTimeConfiguration><Enabled>true</Enabled><TouchTimesDisplayOrder>3,1</TouchTimesDisplayOrder></TouchTimeConfiguration>" +
                "<ResourceSchedulingConfiguration><ReturnsAvailable>true</ReturnsAvailable></ResourceSchedulingConfiguration>" +
                "<QuoteNotes><Note2 Name=\"Install\" Visibility=\"LineItemAndVerificationTab\" MaxCharactersForGeneralNotes=\"200\" /></QuoteNotes></configuration>",
                "<configuration><servers RemoteServer1=\"http://127.0.0.1:1/\" /></configuration>");

            Assert.Equal("http://127.0.0.1:1/", config.RemoteServer1);
            Assert.Equal("SecureServices.asmx", config.SecureService);
            Assert.Equal("ParadigmPlus", config.ApplicationName);
            Assert.True(config.AllowDataCaching);
            Assert.True(config.ProjectLevelDataForOpportunities);
            Assert.Equal(40, config.ResourceSchedulingDescriptionToolTipLength);
            Assert.True(config.TouchTimeConfiguration.Enabled);
            // The comma-separated order is kept as written, not sorted.
            Assert.Equal(new[] { TouchTimesContext.Line, TouchTimesContext.Profile }, config.TouchTimeConfiguration.TouchTimesDisplayOrder);
            Assert.True(config.ResourceSchedulingConfiguration.ReturnsAvailable);
            // The note configured as Note2 is expected at index 1 of QuoteNoteConfigs.
            QuoteNoteConfiguration note = config.QuoteNoteConfigs[1];
            Assert.Equal(NoteTypes.Note2, note.NoteType);
            Assert.Equal(200, note.MaxCharactersForGeneralNotes);
            // Visibility LineItemAndVerificationTab turns on the line-item and verification-tab
            // flags and leaves the quote-level flag off.
            Assert.True(note.VisibleAtLineItemLevel && note.VisibleAtVerificationTabLevel);
            Assert.False(note.VisibleAtQuoteLevel);
        }

        /// <summary>The server data access's, the user management's and the unit-test run's settings are read by their names like the client's.</summary>
        [Fact]
        public void Constructor_ReadsTheSettingsTheServerUserManagementAndUnitTestRunRead()
        {
            // The encrypted file is an empty configuration here, so every asserted value has to
            // come from the IP file.
            clsApplicationConfiguration config = Load("<configuration />",
                "<configuration><config SeparationMode=\"SeparateAtTactical\" UseSnapshotTransaction=\"True\" SyncClientDataToERP=\"True\" " +
                "InstallationChargeLabel=\"Install\" EnableDealerPrefix=\"3\" GrossMarginRoundingPrecision=\"2\" /></configuration>");

            Assert.Equal(TormeVex.SeparationMode.SeparationMode.SeparateAtTactical, config.SeparationMode);
            Assert.True(config.UseSnapshotTransaction);
            // SyncClientDataToERP sits on the config element like the other attributes but
            // surfaces under DataSyncConfiguration.
            Assert.True(config.DataSyncConfiguration.SyncClientDataToERP);
            Assert.Equal("Install", config.InstallationChargeLabel);
            Assert.Equal(3, config.EnableDealerPrefix);
            Assert.Equal(2, config.GrossMarginRoundingPrecision);
        }

        /// <summary>The configured step between line numbers is the one a quote numbers its new lines by (CallConfigurator reads clsQuotation's).</summary>
        [Fact]
        public void Constructor_GivesTheLineNumberSeedToTheQuotesNumbering()
        {
            try
            {
                // LineNumberSeed is static on clsQuotation, so the constructor changes it for the
                // whole process. The finally block sets it back to 10 so later tests that number
                // quote lines are not affected.
                Load("<configuration />", "<configuration><config LineNumberSeed=\"100\" /></configuration>");

                Assert.Equal(100, TormeVex.Quotation.clsQuotation.LineNumberSeed);
            }
            finally
            {
                TormeVex.Quotation.clsQuotation.LineNumberSeed = 10;
            }
        }

        /// <summary>The server database's connection string under the name the product's other configuration readers give it.</summary>
        [Fact]
        public void Constructor_ReadsTheServerConnectionStringAsTheOtherConfigurationsSpellIt()
        {
            // The attribute is spelled SqlServerConnectionString while the property is
            // SQLServerConnectionString, and this test pins that mapping.
            clsApplicationConfiguration config = Load("<configuration />", "<configuration><config SqlServerConnectionString=\"Server=a\" /></configuration>");

            Assert.Equal("Server=a", config.SQLServerConnectionString);
        }

        /// <summary>The terminal server's database folder is the user's subfolder of the one set, as the PK tools' and the parts configurator's readers give it.</summary>
        [Fact]
        public void Constructor_GivesTheTerminalServerDatabaseDirectoryAsTheUsersSubfolder()
        {
            string sUserName = Environment.GetEnvironmentVariable("USERNAME");
            // USERNAME is process-wide, so the finally block puts back the earlier value. If that
            // value was null, setting it removes the variable.
            Environment.SetEnvironmentVariable("USERNAME", "jdoe");
            try
            {
                clsApplicationConfiguration config = Load("<configuration />", "<configuration><config TerminalServerDatabaseDirectory=\"/ts\" /></configuration>");

                // The user name is appended to the configured folder as a subfolder.
                Assert.Equal(Path.Combine("/ts", "jdoe"), config.TerminalServerDatabaseDirectory);
            }
            finally
            {
                Environment.SetEnvironmentVariable("USERNAME", sUserName);
            }
        }

        [Fact]
        public void ResourceSchedulingConfiguration_CombinesConfigurePointAndSharedConfig()
        {
            // Only the encrypted file carries settings here; the IP file is an empty
            // configuration.
            clsApplicationConfiguration config = Load(
                "<configuration><config EnableRetentionAndHeldItems=\"True\" DealerSystem=\"False\" UseLineLevelInstallation=\"True\" />" +
                "<TouchTimeConfiguration><DefaultInterval>15</DefaultInterval></TouchTimeConfiguration>" +
                "<ResourceSchedulingConfiguration><ShowPurchasedPartsColumn>true</ShowPurchasedPartsColumn></ResourceSchedulingConfiguration></configuration>",
                "<configuration />");

            // The two instances differ only in the second argument, and every difference asserted
            // below follows from that flag.
            ResourceSchedulingConfiguration calnoVio = new ResourceSchedulingConfiguration(config, true, "Database=BrabeRen", 60, Color.Red, true, true, true, false, false, true);
            ResourceSchedulingConfiguration point = new ResourceSchedulingConfiguration(config, false, "Database=BrabeRen", 60, Color.Red, true, true, true, false, false, true);

            // The configure point's arguments override the shared point's column setting.
            Assert.False(calnoVio.ShowPurchasedPartsColumn);
            Assert.True(calnoVio.ShowInstallationCharges);
            // DefaultInterval comes from the loaded configuration's TouchTimeConfiguration, not
            // from the constructor arguments.
            Assert.Equal(15, calnoVio.TouchTimeConfig.DefaultInterval);
            // Retention in the master point needs a dealer system; external users only come from other points.
            Assert.False(calnoVio.RetentionEnabled);
            Assert.False(calnoVio.AllowExternalUsers);
            Assert.True(point.RetentionEnabled);
            Assert.True(point.AllowExternalUsers);
        }
    }
}
