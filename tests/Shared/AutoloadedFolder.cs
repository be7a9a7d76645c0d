using System;
using System.IO;

/// <summary>
/// A client folder the Autoloader made, for the tests of the programs that read it: the Autoloader, started
/// as the Scheduler starts it, on a folder with its config, blank database and schema list (beside the test),
/// against the web services' stand-in, whose configurator (type 22, the PK's) is new at version 4 and PK
/// version 12, with the PK's one zip, and whose configurator element holds the children given.
/// </summary>
sealed class AutoloadedFolder : IDisposable
{
    public readonly string Root = Path.Combine(Path.GetTempPath(), "autoloaded_" + Guid.NewGuid().ToString("N"));
    private readonly string m_sData;

    public AutoloadedFolder(string configuratorChildren = "")
    {
        m_sData = Root + "_webservices";
        string pk = Path.Combine(m_sData, "Braberen", "Configurators", "PK", "pk12");
        Directory.CreateDirectory(pk);
        Directory.CreateDirectory(Path.Combine(Root, "cache"));
        File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"demo\" Password=\"secret\" ID=\"" + Guid.NewGuid() + "\" /></Users>");
        File.WriteAllText(Path.Combine(m_sData, "Applications.xml"), "<Applications><Application Name=\"Braberen\" InstallName=\"a.txt\" /></Applications>");
        File.WriteAllText(Path.Combine(m_sData, "Braberen", "a.txt"), "a");
        File.WriteAllText(Path.Combine(m_sData, "Configurators.xml"), "<Configurators><Configurator ID=\"" + ZALDETIA.AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID + "\" Name=\"PK\" VersionID=\""
            + Guid.NewGuid() + "\" Version=\"4\" WorkingPath=\"Configurators\\PK\" PKVersion=\"12\" SecondaryName=\"\" SecondaryClass=\"\" Type=\"22\">" + configuratorChildren + "</Configurator></Configurators>");
        using (Ionic.Zip.ZipFile zip = new Ionic.Zip.ZipFile())
        {
            zip.AddEntry("ParadigmPlus.db3", "main");
            zip.Save(Path.Combine(pk, "pk12.zip"));
        }
        int port = SoapService.FreePort();
        File.WriteAllText(Path.Combine(Root, "autoloader.config"), "<autoloader><log LogFileName=\"autoloader.log\" /><servers RemoteServer1=\"http://127.0.0.1:" + port
            + "\" AutoloaderService=\"/AutoloaderServices.asmx\" SecureService=\"/SecureServices.asmx\" WebHostingServer=\"http://127.0.0.1:" + port + "\" GlobalCacheLocation=\"" + Path.Combine(Root, "cache") + "\" /></autoloader>");
        foreach (string file in new[] { "BlankBraberen.sdf", "DBSchemaUpdater.xml" })
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(Root, file));
        using (new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/"))
            ExitCode = new ZALDETIA.Autoloader.Autoloader(Root, new[] { "demo", "secret" }).Run();
        System.Data.SQLite.SQLiteConnection.ClearAllPools();
    }

    /// <summary>The Autoloader's exit code.</summary>
    public readonly int ExitCode;

    public void Dispose()
    {
        System.Data.SQLite.SQLiteConnection.ClearAllPools();
        Directory.Delete(Root, true);
        Directory.Delete(m_sData, true);
    }
}
