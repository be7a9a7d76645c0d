using System;
using System.IO;
using System.Xml;
using TormeVex;
using TormeVex.Security;
using WeltaRia;
using Xunit;

public class ConfigurationTests : IDisposable
{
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

        ParadigmPlusAppConfig config = new ParadigmPlusAppConfig("<ZALDETIASecurity><ViewBom value=\"1\" /><ImportUnit value=\"0\" /></ZALDETIASecurity>", m_sDir);

        Assert.True(config.HideCustomItemButton);
        Assert.True(config.ViewBOM);
        Assert.False(config.ImportUnit);
        Assert.Equal(new ParadigmPlusAppConfig(config).HideCustomItemButton, config.HideCustomItemButton);
    }

    [Fact]
    public void SQLiteBufferSettingsReadAttributesAndKeepDefaults()
    {
        XmlDocument doc = new XmlDocument();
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
        string dir = Path.Combine(Path.GetTempPath(), "WeltaRiaOrder" + Guid.NewGuid().ToString("N"));
        OrderOutputFile file = new OrderOutputFile("Q100.csv");
        OrderOutputLine line = new OrderOutputLine(false) { LineNumber = "1234", ItemNumber = "W-1", Description = "Window, white" + Environment.NewLine + "grid", UOM = "EA", QTY = "2" };
        file.Add(line);
        try
        {
            file.SaveFile(dir);
            string[] rows = File.ReadAllLines(Path.Combine(dir, "Q100.csv"));

            Assert.Equal("Line #,Item #,Description,Tally,Unit Price,UM,Qty,Cost,Weight,Header Comments,Line Comments,Package #,Package Name", rows[0]);
            Assert.Equal("123,W-1,Window  white grid,,,EA,2,,,,,,", rows[1]);
        }
        finally
        {
            Directory.Delete(dir, true);
        }
    }
}
