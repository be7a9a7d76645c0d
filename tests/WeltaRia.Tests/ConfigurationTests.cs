/*
 * Tests how configuration objects combine an encrypted base file with a plain override file, both
 * written into a fresh temporary folder for each test. It also covers how a few settings classes
 * read, copy, save and write their data. xUnit builds a new instance for every test, so the
 * constructor's folder and the recursive delete in Dispose bracket each test on its own. The
 * order-file test uses its own folder and removes it in a finally block.
 */
using System;
using System.IO;
using System.Xml;
using TormeVex;
using TormeVex.Security;
using WeltaRia;
using Xunit;

public class ConfigurationTests : IDisposable
{
    /// <summary>
    /// The N format gives the Guid as 32 hex digits with no hyphens, so each instance gets a folder
    /// name that no other test shares.
    /// </summary>
    private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "WeltaRiaTests" + Guid.NewGuid().ToString("N"));

    public ConfigurationTests()
    {
        Directory.CreateDirectory(m_sDir);
    }

    public void Dispose()
    {
        Directory.Delete(m_sDir, true);
    }

    [Fact]
    public void PKToolsConfigReadsTheEncryptedFileWithThePlainOverride()
    {
        // The encrypted base sets MeasurementType 2 and turns the hard warning off, while the
        // plain override sets only MeasurementType 1. The test expects 1 to win and to read as
        // Imperial, and the base's warning setting to still hold.
        new Encryption().Encrypt("<pktools><config HelpLogo=\"logo.png\" MeasurementType=\"2\" VersionValidationIsHardWarning=\"false\" /></pktools>",
            Path.Combine(m_sDir, "pktools.config.enc"));
        File.WriteAllText(Path.Combine(m_sDir, "pktoolsIP.config"), "<pktools><config MeasurementType=\"1\" /></pktools>");

        PKToolsConfig config = new PKToolsConfig(PKToolsConfig.PKTools.BomGenerator, m_sDir);
        config.LoadConfiguration();

        Assert.Equal(ManufacturerMeasurementTypes.Imperial, config.BackendMeasurementType);
        Assert.Equal(ManufacturerMeasurementTypes.Imperial, config.DisplayMeasurementType);
        Assert.False(((ILoginConfiguration)config).VersionValidationIsHardWarning);
    }

    [Fact]
    public void PKToolsConfigKeepsDefaultsWithoutItsEncryptedFile()
    {
        // There is no encrypted file this time, and the test expects the override on its own to
        // change nothing: Undefined stays, and the hard warning stays on.
        File.WriteAllText(Path.Combine(m_sDir, "pktoolsIP.config"), "<pktools><config MeasurementType=\"1\" /></pktools>");

        PKToolsConfig config = new PKToolsConfig(PKToolsConfig.PKTools.Editor, m_sDir);
        config.LoadConfiguration();

        Assert.Equal(ManufacturerMeasurementTypes.Undefined, config.BackendMeasurementType);
        Assert.True(config.VersionValidationIsHardWarning);
    }

    [Fact]
    public void ParadigmPlusAppConfigLayersTheOverrideFolderAndTheUserRights()
    {
        new Encryption().Encrypt("<configurator><config HideCustomItemButton=\"false\" /></configurator>",
            Path.Combine(m_sDir, "configurator.config.enc"));
        File.WriteAllText(Path.Combine(m_sDir, "configuratorIP.config"), "<configurator><config HideCustomItemButton=\"true\" /></configurator>");

        // The security XML grants ViewBom with 1 and denies ImportUnit with 0, and the override's
        // true beats the encrypted false for HideCustomItemButton.
        ParadigmPlusAppConfig config = new ParadigmPlusAppConfig("<ZALDETIASecurity><ViewBom value=\"1\" /><ImportUnit value=\"0\" /></ZALDETIASecurity>", m_sDir);

        Assert.True(config.HideCustomItemButton);
        Assert.True(config.ViewBOM);
        Assert.False(config.ImportUnit);
        // The copy constructor keeps the loaded value.
        Assert.Equal(new ParadigmPlusAppConfig(config).HideCustomItemButton, config.HideCustomItemButton);
    }

    [Fact]
    public void AReferenceBrandsFilesOverlayACopyOfTheLoadedBrandsSettings()
    {
        // The data access's configuration for a reference brand (GetReferenceBrandDA): the main brand's, then the reference brand's folder.
        Directory.CreateDirectory(Path.Combine(m_sDir, "MainPK"));
        Directory.CreateDirectory(Path.Combine(m_sDir, "Acme"));
        new Encryption().Encrypt("<configurator><config /></configurator>", Path.Combine(m_sDir, "configurator.config.enc"));
        File.WriteAllText(Path.Combine(m_sDir, "configuratorIP.config"), "<configurator><config /></configurator>");
        new Encryption().Encrypt("<configurator><config HideCustomItemButton=\"true\" /></configurator>", Path.Combine(m_sDir, "MainPK", "configurator.config.enc"));
        new Encryption().Encrypt("<configurator><config HideCustomItemButton=\"false\" /></configurator>", Path.Combine(m_sDir, "Acme", "configurator.config.enc"));
        ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(string.Empty, m_sDir);
        // Brand 7's BackendName names the subfolder that the reference brand's file is read from.
        config.Brands = new TormeVex.Brands.BrandList { new TormeVex.Brands.Brand { BrandID = 7, BackendName = "Acme" } };
        // Loading brand 0 applies the MainPK folder's file, so the main config reads true, as the
        // last assertion checks.
        config.LoadConfigurationFile(0);

        // The reference config lays that brand's false over a copy, so it reads false while the
        // main config stays true.
        ParadigmPlusAppConfig reference = new ParadigmPlusAppConfig(config, 7);

        Assert.False(reference.HideCustomItemButton);
        Assert.Equal(7, reference.LoadedBrandID);
        Assert.True(config.HideCustomItemButton);
        // Reloading the main brand applies the reference brand after it again.
        reference.LoadConfigurationFile(0);
        Assert.False(reference.HideCustomItemButton);
    }

    [Fact]
    public void SQLiteBufferSettingsReadAttributesAndKeepDefaults()
    {
        XmlDocument doc = new XmlDocument();
        // Only Enabled and Size are given, so RequiredMemory keeps its default of 1024.
        doc.LoadXml("<SQLiteBuffer Enabled=\"false\" Size=\"20\" />");
        SQLiteBufferSettings settings = new SQLiteBufferSettings();

        settings.LoadSerialization(doc.DocumentElement);

        Assert.False(settings.Enabled);
        Assert.Equal(20, settings.Size);
        Assert.Equal(1024, settings.RequiredMemory);
    }

    [Fact]
    public void ApplicationPrefsSavesAndLoadsBesideTheProgram()
    {
        // The program path need not exist; the prefs are saved beside it inside the test folder,
        // which Dispose removes.
        string program = Path.Combine(m_sDir, "Program.exe");
        ApplicationPrefs prefs = new ApplicationPrefs(program);
        prefs.HasAddFormSettings = true;
        prefs.AddFormSize = new System.Drawing.Size(640, 480);
        prefs.AddFormMaximized = true;
        prefs.Save();

        ApplicationPrefs loaded = new ApplicationPrefs(program);
        loaded.Load();

        Assert.True(loaded.HasAddFormSettings);
        Assert.Equal(new System.Drawing.Size(640, 480), loaded.AddFormSize);
        Assert.True(loaded.AddFormMaximized);
    }
}

public class OrderOutputFileTests
{
    [Fact]
    public void OrderFileWritesTheHeaderThenCleanedLines()
    {
        // This folder is not created beforehand; the test reads the file back from it after
        // SaveFile and deletes it in finally.
        string dir = Path.Combine(Path.GetTempPath(), "WeltaRiaOrder" + Guid.NewGuid().ToString("N"));
        OrderOutputFile file = new OrderOutputFile("Q100.csv");
        // The test expects LineNumber 1234 to come out as 123, the comma in the description to
        // become a space and the line break to become one space.
        OrderOutputLine line = new OrderOutputLine(false) { LineNumber = "1234", ItemNumber = "W-1", Description = "Window, white" + Environment.NewLine + "grid", UOM = "EA", QTY = "2" };
        file.Add(line);
        try
        {
            file.SaveFile(dir);
            string[] rows = File.ReadAllLines(Path.Combine(dir, "Q100.csv"));

            // The header has 13 columns, and each line fills all 13, leaving the unset ones empty.
            Assert.Equal("Line #,Item #,Description,Tally,Unit Price,UM,Qty,Cost,Weight,Header Comments,Line Comments,Package #,Package Name", rows[0]);
            Assert.Equal("123,W-1,Window  white grid,,,EA,2,,,,,,", rows[1]);
        }
        finally
        {
            Directory.Delete(dir, true);
        }
    }
}
