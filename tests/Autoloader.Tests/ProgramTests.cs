using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader.Tests
{
    public class ProgramTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "autoloader_" + Guid.NewGuid().ToString("N"));
        private readonly string m_sData = Path.Combine(Path.GetTempPath(), "webservices_" + Guid.NewGuid().ToString("N"));

        public ProgramTests()
        {
            Directory.CreateDirectory(m_sRoot);
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
            if (Directory.Exists(m_sData))
                Directory.Delete(m_sData, true);
        }

        private void WriteConfig(int port, string settings = "")
        {
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"),
                "<autoloader><log LogFileName=\"autoloader.log\" />"
                + "<servers RemoteServer1=\"http://127.0.0.1:" + port + "\" AutoloaderService=\"/AutoloaderServices.asmx\""
                + " SecureService=\"/SecureServices.asmx\"" + settings + " /></autoloader>");
        }

        private string Log()
        {
            return File.ReadAllText(Path.Combine(m_sRoot, "autoloader.log"));
        }

        [Fact]
        public void Run_WithoutConfigInItsFolder_ReturnsErrorOccurredAndLogsIt()
        {
            Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred, new Autoloader(m_sRoot, new[] { "jdoe", "secret", "BC", "1" }).Run());
            Assert.Contains("Cannot read the configuration", Log());
        }

        /// <summary>
        /// Starts the web services' stand-in on a data folder whose user demo (password secret)
        /// may sign in and whose application Braberen (installed where a.txt is) serves a.txt,
        /// in GZip chunks where zipped.
        /// </summary>
        private HttpListener StartWebServices(int port, string serverContent, bool zipped, string brands)
        {
            Directory.CreateDirectory(Path.Combine(m_sData, "Braberen"));
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"demo\" Password=\"secret\" ID=\"11111111-2222-3333-4444-555555555555\" Brands=\"" + brands + "\" /></Users>");
            File.WriteAllText(Path.Combine(m_sData, "Applications.xml"), "<Applications><Application Name=\"Braberen\" InstallName=\"a.txt\" Zipped=\"" + zipped + "\" /></Applications>");
            File.WriteAllText(Path.Combine(m_sData, "Braberen", "a.txt"), serverContent);
            return new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
        }

        private Autoloader m_oAutoloader;

        /// <summary>
        /// Runs the Autoloader of the folder with the web services up: as BaseCamp's service starts
        /// it, else with the options given after the user and password (none as the Scheduler starts it).
        /// </summary>
        private int[] Run(string password, string serverContent, bool zipped, int runs, string[] options = null, string brands = "", string settings = "")
        {
            int port = SoapService.FreePort();
            Directory.CreateDirectory(Path.Combine(m_sRoot, "cache"));
            // ZALDETIA.AutoloaderLib's ParseConfigFile leaves its reader of autoloader.config open until it is finalized, and Mono refuses to rewrite an open file.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            WriteConfig(port, " GlobalCacheLocation=\"" + Path.Combine(m_sRoot, "cache") + "\" WebHostingServer=\"http://127.0.0.1:" + port + "\"" + settings);
            foreach (string file in new[] { "BlankBraberen.sdf", "DBSchemaUpdater.xml" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(m_sRoot, file), true);
            using (HttpListener listener = StartWebServices(port, serverContent, zipped, brands))
            {
                int[] results = new int[runs];
                for (int i = 0; i < runs; i++)
                    results[i] = (m_oAutoloader = new Autoloader(m_sRoot, new[] { "demo", password }.Concat(options ?? new[] { "BC", "1", "skipuserinteractionui" }).ToArray())).Run();
                return results;
            }
        }

        [Fact]
        public void Run_WithAWrongPassword_IsRefusedAndStops()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred }, Run("wrong", "new content", true, 1));
            Assert.Contains("SessionID has expired", Log());
            Assert.False(Directory.Exists(Path.Combine(m_sRoot, "Temp")));
        }

        [Fact]
        public void Run_SignedIn_MakesItsLocalDatabase_KeepsItsMachineId_AndFindsNoFileToUpdate()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            // The first run makes Braberen.sdf from the blank and a machine id tied to its check
            // file; the second keeps both. The local a.txt matches the server's: nothing to download.
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded, (int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded },
                Run("secret", "same", false, 2));
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(Log(), "Created new local database"));
            string checkFile = Assert.Single(Directory.GetFiles(m_sRoot, "*.donotcopy"));
            Assert.Equal(Path.GetFileNameWithoutExtension(checkFile), new AutoloaderLib.AutoloaderLib(m_sRoot).GetMID().ToString());
            Assert.False(Directory.Exists(Path.Combine(m_sRoot, "Temp")));
        }

        [Fact]
        public void ItsNewLocalDatabase_GetsTheSchemaUpdatesThroughAutoloaderProcess()
        {
            // The folder holds the blank database and AutoloaderProcess.dll; set 8, above the sets a
            // new database records as current, has an update that adds a table.
            foreach (string file in new[] { "BlankBraberen.sdf", "AutoloaderProcess.dll" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(m_sRoot, file));
            File.WriteAllText(Path.Combine(m_sRoot, "DBSchemaUpdater.xml"), "<DBSchemaUpdater><Database><Versions set=\"0\"><Version Number=\"1\" /></Versions>"
                + "<Versions set=\"8\"><Version Number=\"1\"><Update>CREATE TABLE Extra (ID int)</Update></Version></Versions></Database></DBSchemaUpdater>");

            new AutoloaderLib.AutoloaderLib(m_sRoot);

            using (var connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(m_sRoot, "Braberen.sdf")))
            {
                connection.Open();
                Assert.Equal(0L, new System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM Extra", connection).ExecuteScalar());
                Assert.Equal(2L, Convert.ToInt64(new System.Data.SQLite.SQLiteCommand("SELECT CurrentVersion FROM DatabaseVersion WHERE SetNumber = 8", connection).ExecuteScalar()));
            }
        }

        [Fact]
        public void Run_AsTheSchedulerStartsIt_ListsASetWhoseLastSchemaVersionIsNotAppliedYet()
        {
            // DatabaseVersion keeps the next version to apply (AutoloaderProcess records the last one run plus 1): a local
            // set 0 at 1, the last version of DBSchemaUpdater.xml, still lacks that version's updates.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            foreach (string file in new[] { "BlankBraberen.sdf", "DBSchemaUpdater.xml" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Path.Combine(m_sRoot, file));
            new AutoloaderLib.AutoloaderLib(m_sRoot);
            using (var connection = new System.Data.SQLite.SQLiteConnection("Data Source=" + Path.Combine(m_sRoot, "Braberen.sdf")))
            {
                connection.Open();
                new System.Data.SQLite.SQLiteCommand("UPDATE DatabaseVersion SET CurrentVersion = 1 WHERE SetNumber = 0", connection).ExecuteNonQuery();
            }
            Run("secret", "same", false, 1, new string[0]);
            Assert.Contains("Braberen DB schema update detected for set 0", Log());
            Assert.Equal("open", Manifest("BraberenDB", "status"));
            Assert.Equal("1", Manifest("BraberenDB/set[@number='0']", "localversion"));
        }

        [Fact]
        public void Run_SignedIn_DownloadsTheOutOfDateFileIntoTemp_AndReportsUpdated()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            // The file changed on the server comes as one GZip chunk into Temp, and its entry in the manifest is closed.
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1));
            Assert.Equal("new content", File.ReadAllText(Path.Combine(m_sRoot, "Temp", "a.txt")));
            Assert.Contains("<File name=\"\\a.txt\" basepath=\"\\Braberen\" status=\"closed\"", File.ReadAllText(Path.Combine(m_sRoot, "AutoloaderManifest.xml")));
        }

        [Fact]
        public void Run_WithAFileEmptiedOnTheServer_DownloadsItEmpty()
        {
            // An empty file is one empty chunk, which ZALDETIA.AutoloaderLib's GetChunkedNCompressed asks for again and then takes as the file's data.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", string.Empty, false, 1));
            Assert.Equal(0, new FileInfo(Path.Combine(m_sRoot, "Temp", "a.txt")).Length);
        }

        [Fact]
        public void TheStart_InBaseCampsTemporaryCopy_UpdatesTheClientFolderItsServiceXmlNames()
        {
            // The client folder holds the Autoloader's files; BaseCamp's service runs a copy of them, config
            // included, from its ServiceTemp folder (here one in the web services' data folder), with service.xml beside it.
            string copy = Path.Combine(m_sData, "ServiceTemp", "Client");
            Directory.CreateDirectory(copy);
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
                foreach (string folder in new[] { m_sRoot, copy })
                    File.Copy(file, Path.Combine(folder, Path.GetFileName(file)));
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            int port = SoapService.FreePort();
            Directory.CreateDirectory(Path.Combine(m_sRoot, "cache"));
            WriteConfig(port, " GlobalCacheLocation=\"" + Path.Combine(m_sRoot, "cache") + "\" WebHostingServer=\"http://127.0.0.1:" + port + "\"");
            File.Copy(Path.Combine(m_sRoot, "autoloader.config"), Path.Combine(copy, "autoloader.config"), true);
            File.WriteAllText(Path.Combine(copy, "service.xml"), "<ServiceSettings>\n  <Path>" + m_sRoot + "</Path>\n</ServiceSettings>");
            using (StartWebServices(port, "new content", true, ""))
            using (System.Diagnostics.Process autoloader = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(Path.Combine(copy, "Autoloader.exe"), "demo secret BC 1 skipuserinteractionui") { WorkingDirectory = copy, UseShellExecute = false }))
            {
                autoloader.WaitForExit();
                Assert.Equal((int)AutoLoaderCheckExistingRegistryReturnCode.Success, autoloader.ExitCode);
            }
            Assert.Equal("new content", File.ReadAllText(Path.Combine(m_sRoot, "Temp", "a.txt")));
        }

        [Fact]
        public void Run_WithManifestDebugFilesOn_WritesTheAutoloaderManifestBesideItsLibrary_AndDownloads()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            string debugFile = Path.Combine(Path.GetDirectoryName(typeof(AutoloaderLib.AutoloaderLib).Assembly.Location), "DebugAutoloaderManifest.xml");
            File.Delete(debugFile);
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1, settings: " WriteManifestDebugXmlFiles=\"true\""));
            Assert.Contains("<File name=\"\\a.txt\"", File.ReadAllText(debugFile));
            File.Delete(debugFile);
        }

        [Fact]
        public void Run_FromTheService_LeavesAChangedFileItsDataCacheHolds_AndFindsNoUpdate()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            // The global cache folder of the config holds the server's a.txt: its version file and its one chunk.
            // The cache finds a folder by its lower-cased path and reads it by the path given, as on
            // Windows, whose file names ignore case: here Braberen is a link to braberen.
            string cached = Path.Combine(m_sRoot, "cache", "braberen", "a.txt");
            Directory.CreateDirectory(cached);
            System.Diagnostics.Process.Start("ln", "-s braberen " + Path.Combine(m_sRoot, "cache", "Braberen")).WaitForExit();
            using (System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create())
                File.WriteAllText(Path.Combine(cached, "File.ver"), "v2:" + string.Concat(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes("new content")).Select(b => b.ToString("x2"))));
            File.WriteAllText(Path.Combine(cached, "a.txt.zip.0"), "chunk");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded }, Run("secret", "new content", false, 1));
            Assert.False(Directory.Exists(Path.Combine(m_sRoot, "Temp")));
        }
    
        [Fact]
        public void Run_FromTheService_ClearsItsOwnOldCacheLocks_AndLeavesAnotherMachinesLock()
        {
            // The data cache is shared: a write lock another machine holds while it fills a folder
            // stays; one this machine left behind is cleared.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            string folder = Path.Combine(m_sRoot, "cache", "braberen");
            Directory.CreateDirectory(folder);
            string other = Path.Combine(folder, Guid.NewGuid() + ".wlk"), own = Path.Combine(folder, Guid.NewGuid() + ".wlk");
            File.WriteAllText(other, "OTHERHOST");
            File.WriteAllText(own, Environment.MachineName);
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded }, Run("secret", "same", false, 1));
            Assert.True(File.Exists(other));
            Assert.False(File.Exists(own));
        }

        /// <summary>A zip holding one file of the given name and text.</summary>
        private static void WriteZip(string path, string entry, string text)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            using (Ionic.Zip.ZipFile zip = new Ionic.Zip.ZipFile())
            {
                zip.AddEntry(entry, text);
                zip.Save(path);
            }
        }

        /// <summary>The server's configurator Doors, the Autoloader's own, at version 4 and PK version 12.</summary>
        private void ServeConfigurator()
        {
            Directory.CreateDirectory(m_sData);
            File.WriteAllText(Path.Combine(m_sData, "Configurators.xml"), "<Configurators><Configurator ID=\"" + AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID
                + "\" Name=\"Doors\" VersionID=\"" + Guid.NewGuid() + "\" Version=\"4\" WorkingPath=\"Configurators\\DR\" PKVersion=\"12\" SecondaryName=\"\" SecondaryClass=\"\" /></Configurators>");
        }

        /// <summary>An attribute of the manifest's element at path.</summary>
        private string Manifest(string path, string attribute)
        {
            System.Xml.XmlDocument manifest = new System.Xml.XmlDocument();
            manifest.Load(Path.Combine(m_sRoot, "AutoloaderManifest.xml"));
            return ((System.Xml.XmlElement)manifest.SelectSingleNode("/AutoloaderManifest/" + path)).GetAttribute(attribute);
        }

        [Fact]
        public void Run_WithUserAndPasswordOnly_AsTheSchedulerStartsIt_ComparesTheServersConfigurators_AndDownloadsThePK()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            // Not run from a service, it reads the server's configurators too before the download: its own, which the
            // local database lacks, is listed in the manifest as new, to be fetched at its version and PK version. After the
            // files the run gets that PK: the main PK and the brand Acme of PK 12 (the server's folder of each), whose zips
            // it downloads and unzips into the client folder's pk12, records the brands and the version, and closes the section.
            ServeConfigurator();
            File.WriteAllText(Path.Combine(m_sData, "Brands.xml"), "<Brands><Brand ID=\"3\" BackendName=\"Acme\" /><Brand ID=\"4\" BackendName=\"Other\" /></Brands>");
            string pk = Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12");
            WriteZip(Path.Combine(pk, "pk12.zip"), "ParadigmPlus.db3", "main");
            WriteZip(Path.Combine(pk, "Acme", "Acme12.zip"), "ParadigmPlus.db3", "acme");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1, new string[0]));
            Assert.Equal("new content", File.ReadAllText(Path.Combine(m_sRoot, "Temp", "a.txt")));
            Assert.Equal("main", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "ParadigmPlus.db3")));
            Assert.Equal("acme", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "Acme", "ParadigmPlus.db3")));
            Assert.Equal("New", Manifest("Configurators/ConfiguratorType[@name='Doors']", "action"));
            Assert.Equal("closed", Manifest("ProductKnowledge[@newversion='12']", "status"));
            Assert.Contains("New configurator detected; new version: 4, old version: 0", Log());
            AutoloaderLib.AutoloaderLib local = new AutoloaderLib.AutoloaderLib(m_sRoot);
            Assert.Equal(12, local.GetCurrentPKVer(new Guid(AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID)));
            Assert.Equal(new[] { "0:", "3:Acme" }, local.GetLocalBrandVersions(0, 12).Select(b => b.BrandID + ":" + b.BrandName).OrderBy(b => b));
        }

        [Fact]
        public void Run_OnAConfiguratorTheServerRenamedAndUpdated_TakesItsNameThenItsNewPKAsCurrent()
        {
            // A day after its configurator was added, the server has renamed it and holds PK 13 (a version of its own); the files
            // are current. The next run lists it as edited (a name change wins) and fetches the PK; the one after lists it as
            // updated, with nothing else to do; the next lists it no more. Another configurator's new version (which no member
            // records, so each run lists it) leaves the Autoloader's own configurator at its own version.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            ServeConfigurator();
            string windows = "<Configurator ID=\"" + Guid.NewGuid() + "\" Name=\"Windows\" Type=\"5\" VersionID=\"" + Guid.NewGuid() + "\" WorkingPath=\"Configurators\\WN\" PKVersion=\"12\" SecondaryName=\"\" SecondaryClass=\"\" Version=";
            File.WriteAllText(Path.Combine(m_sData, "Configurators.xml"), File.ReadAllText(Path.Combine(m_sData, "Configurators.xml")).Replace("</", windows + "\"1\" /></"));
            WriteZip(Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12", "pk12.zip"), "ParadigmPlus.db3", "main");
            WriteZip(Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk13", "pk13.zip"), "ParadigmPlus.db3", "main13");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "same", false, 1, new string[0]));
            File.WriteAllText(Path.Combine(m_sData, "Configurators.xml"), "<Configurators><Configurator ID=\"" + AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID + "\" Name=\"Doors and Windows\" VersionID=\""
                + Guid.NewGuid() + "\" Version=\"4\" WorkingPath=\"Configurators\\DR\" PKVersion=\"13\" SecondaryName=\"\" SecondaryClass=\"\" />" + windows + "\"2\" /></Configurators>");
            string runs = string.Empty;
            for (int i = 0; i < 3; i++)
            {
                File.Delete(Path.Combine(m_sRoot, "AutoloaderManifest.xml"));
                runs += Run("secret", "same", false, 1, new string[0])[0] + ":";
                System.Xml.XmlDocument manifest = new System.Xml.XmlDocument();
                manifest.Load(Path.Combine(m_sRoot, "AutoloaderManifest.xml"));
                runs += string.Concat(manifest.SelectNodes("//ConfiguratorType[@id='" + new Guid(AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID) + "']/@action")
                    .Cast<System.Xml.XmlAttribute>().Select(a => a.Value)) + ";";
            }
            Assert.Equal("0:Edit;0:UpdateVersion;0:;", runs);
            Assert.Equal(13, new AutoloaderLib.AutoloaderLib(m_sRoot).GetCurrentPKVersion(0));
        }

        [Fact]
        public void Run_ForAUserOfOneBrand_GetsTheMainPKAndThatBrandsPKOnly()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            ServeConfigurator();
            File.WriteAllText(Path.Combine(m_sData, "Brands.xml"), "<Brands><Brand ID=\"3\" BackendName=\"Acme\" /><Brand ID=\"4\" BackendName=\"Other\" /></Brands>");
            string pk = Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12");
            WriteZip(Path.Combine(pk, "pk12.zip"), "ParadigmPlus.db3", "main");
            WriteZip(Path.Combine(pk, "Acme", "Acme12.zip"), "ParadigmPlus.db3", "acme");
            WriteZip(Path.Combine(pk, "Other", "Other12.zip"), "ParadigmPlus.db3", "other");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1, new string[0], "3"));
            Assert.Equal("main", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "ParadigmPlus.db3")));
            Assert.Equal("acme", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "Acme", "ParadigmPlus.db3")));
            Assert.False(Directory.Exists(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "Other")));
        }

        [Fact]
        public void Run_WithABrandsManualPKInTheDataCache_UnzipsTheManualFilesForThatBrand()
        {
            // The data cache holds manual files for Acme under the configurator's folder, as ZALDETIA.AutoloaderLib reads them:
            // <configurator>\pk12.manual\Acme with its manifest; they take the place of the server's Acme files.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            ServeConfigurator();
            File.WriteAllText(Path.Combine(m_sData, "Brands.xml"), "<Brands><Brand ID=\"3\" BackendName=\"Acme\" /></Brands>");
            string pk = Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12");
            WriteZip(Path.Combine(pk, "pk12.zip"), "ParadigmPlus.db3", "main");
            WriteZip(Path.Combine(pk, "Acme", "Acme12.zip"), "ParadigmPlus.db3", "acme");
            // The cache looks for a folder by its lower-cased path (Windows ignores case): each named folder links to it here.
            string manual = Path.Combine(m_sRoot, "cache", "braberen", "configurators", "dr", "pk12.manual", "acme");
            foreach (string folder in new[] { "cache/Braberen", "cache/braberen/Configurators", "cache/braberen/configurators/DR", "cache/braberen/configurators/dr/pk12.manual/Acme" })
            {
                Directory.CreateDirectory(Path.Combine(m_sRoot, folder.ToLower()));
                System.Diagnostics.Process.Start("ln", "-s " + Path.GetFileName(folder).ToLower() + " " + Path.Combine(m_sRoot, folder)).WaitForExit();
            }
            WriteZip(Path.Combine(manual, "Acme12.zip"), "ParadigmPlus.db3", "manual");
            File.WriteAllText(Path.Combine(manual, "File.ver"), "v2:12");
            File.WriteAllText(Path.Combine(manual, "Acmemanifest12.manual.xml"), "<ZALDETIAManifest><file name=\"\\Configurators\\DR\\pk12.manual\\Acme\\Acme12.zip\" filesize=\""
                + new FileInfo(Path.Combine(manual, "Acme12.zip")).Length + "\" /></ZALDETIAManifest>");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "same", false, 1, new string[0], "3"));
            Assert.Equal("manual", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "Acme", "ParadigmPlus.db3")));
        }

        [Fact]
        public void Run_WithItsFilesCurrent_ChecksTheCacheForTheNewPK_AndDownloadsIt()
        {
            // No file to download: the PK alone is new, so the run asks the server for the PK's related
            // versions and looks for them in its cache (which has none) before it fetches the PK.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            ServeConfigurator();
            WriteZip(Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12", "pk12.zip"), "ParadigmPlus.db3", "main");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "same", false, 1, new string[0]));
            Assert.Equal("main", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "ParadigmPlus.db3")));
            Assert.Equal("closed", Manifest("ProductKnowledge[@newversion='12']", "status"));
        }

        [Fact]
        public void Run_WithAPKVersionTheServerHasNoFilesFor_EndsInError_AndLeavesThePKSectionOpen()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            ServeConfigurator();
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred }, Run("secret", "new content", true, 1, new string[0]));
            Assert.Contains("Unable to retrieve PK information from the server for PK version 12", Log());
            Assert.Equal("open", Manifest("ProductKnowledge[@newversion='12']", "status"));
        }

        [Fact]
        public void Run_AgainOnTheOpenPKSectionOfItsManifest_GetsTheBrandsOfTheUserAsTheServerGivesThem()
        {
            // The first run leaves the PK section open (the server has no files for it yet); the next, within the day,
            // takes the manifest as it is and gets the PK the server now holds, for the user's brand as the server gives it.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            ServeConfigurator();
            File.WriteAllText(Path.Combine(m_sData, "Brands.xml"), "<Brands><Brand ID=\"3\" BackendName=\"Acme\" /><Brand ID=\"4\" BackendName=\"Other\" /></Brands>");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred }, Run("secret", "new content", true, 1, new string[0], "3"));
            string pk = Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12");
            WriteZip(Path.Combine(pk, "pk12.zip"), "ParadigmPlus.db3", "main");
            WriteZip(Path.Combine(pk, "Acme", "Acme12.zip"), "ParadigmPlus.db3", "acme");
            WriteZip(Path.Combine(pk, "Other", "Other12.zip"), "ParadigmPlus.db3", "other");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1, new string[0], "3"));
            Assert.Equal("acme", File.ReadAllText(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "Acme", "ParadigmPlus.db3")));
            Assert.False(Directory.Exists(Path.Combine(m_sRoot, "Configurators", "DR", "pk12", "Other")));
        }

        private AutoloaderStatus Status()
        {
            Autoloader autoloader = m_oAutoloader;
            object helper = autoloader == null ? null : typeof(Autoloader).GetField("m_oALThreadHelper", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(autoloader);
            return helper == null ? null : ((AutoloaderStatusThreadHelper)helper).oTStatus;
        }

        [Fact]
        public void Run_WithItsStatusWindow_ShowsItWhileDownloading_AndClosesItWithTheResult()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1, new[] { "BC", "1" }));
            Assert.True(Status().UICreated);
            Assert.Equal(System.Windows.Forms.DialogResult.OK, Status().StatusResult);
        }

        [Fact]
        public void Run_WithItsStatusWindow_ThatFailsOnAFileItCannotWrite_ClosesTheWindowWithTheFailure()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            // Temp/a.txt is a folder: the download can't write the file and throws.
            Directory.CreateDirectory(Path.Combine(m_sRoot, "Temp", "a.txt"));
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred }, Run("secret", "new content", true, 1, new[] { "BC", "1" }));
            Assert.Equal(System.Windows.Forms.DialogResult.Abort, Status().StatusResult);
            Assert.False(Status().Visible);
        }

        private T StatusControl<T>(string name)
        {
            return (T)typeof(AutoloaderStatus).GetField(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(Status());
        }

        [Fact]
        public void Run_WithAFileToUpdate_EndsItsOverallProgressFull_AndShowsThePercentageOfItsChunks()
        {
            // The overall bar counts the files, one step each: the one file fills it.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            Run("secret", "new content", true, 1);
            System.Windows.Forms.ProgressBar overall = StatusControl<System.Windows.Forms.ProgressBar>("pbrTotalFile");
            Assert.Equal(1, overall.Maximum);
            Assert.Equal(1, overall.Value);
            // One chunk downloaded: the nine tenths that clsDownloadInfo gives the chunks.
            Assert.Equal("90", StatusControl<System.Windows.Forms.Label>("lblPctCompleted").Text);
        }

        [Fact]
        public void Run_WithAFileOfThreeChunks_ShowsTheRateOfEachChunk_NotOfTheFileSoFar()
        {
            // Each chunk is timed from its own start, as Autoloader's downloads time theirs: the window held up for 2.5 s at the
            // first chunk's rate is no chunk's time, so three 90 KB chunks, each under a second, average 78.75 KB/sec.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            System.Threading.Thread holder = new System.Threading.Thread(() =>
            {
                for (int i = 0; i < 30000 && Status() == null; i++)
                    System.Threading.Thread.Sleep(1);
                bool held = false;
                StatusControl<System.Windows.Forms.Label>("lblTransferRate").TextChanged += (sender, e) =>
                {
                    if (!held)
                        System.Threading.Thread.Sleep(2500);
                    held = true;
                };
            });
            holder.Start();
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", new string('x', 3 * 92160), true, 1, new[] { "BC", "1" }));
            holder.Join();
            Assert.Equal("( 78.75 KB/sec )", StatusControl<System.Windows.Forms.Label>("lblTransferRate").Text);
        }

        [Fact]
        public void Run_WithAFileAndANewPK_EndsThePKsDownloadWithNoTimeLeft()
        {
            // The time left and percent shown for the PK count its own file, not the file's chunk downloaded before it: none left,
            // and the nine tenths that clsDownloadInfo gives the chunks.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            ServeConfigurator();
            WriteZip(Path.Combine(m_sData, "Braberen", "Configurators", "DR", "pk12", "pk12.zip"), "ParadigmPlus.db3", "main");
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", "new content", true, 1, new string[0]));
            Assert.Equal("0 sec", StatusControl<System.Windows.Forms.Label>("lblTimeLeft").Text);
            Assert.Equal("90", StatusControl<System.Windows.Forms.Label>("lblPctCompleted").Text);
        }

        [Fact]
        public void Run_ItsStatusWindowClosedByItsBox_GoesOnWithTheDownload()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            byte[] content = new byte[3000000];
            new Random(1).NextBytes(content);
            // The window is closed by its box once the first chunk is on its way: that records Cancel as its result alone (ZALDETIA.AutoloaderLib).
            System.Threading.Thread closer = new System.Threading.Thread(() =>
            {
                for (int i = 0; i < 600 && (Status() == null || !Status().UICreated || !File.Exists(Path.Combine(m_sRoot, "Temp", "a.txt"))); i++)
                    System.Threading.Thread.Sleep(50);
                Status().Invoke(new Action(Status().Close));
            });
            closer.Start();
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", Convert.ToBase64String(content), true, 1, new[] { "BC", "1" }));
            closer.Join();
            Assert.Equal(System.Windows.Forms.DialogResult.Cancel, Status().StatusResult);
            Assert.Equal(Convert.ToBase64String(content), File.ReadAllText(Path.Combine(m_sRoot, "Temp", "a.txt")));
        }

        [Fact]
        public void Run_KeepsItsHeartbeatFreshWhileItDownloads_AsTheServiceAndAnotherRunReadIt()
        {
            // BaseCamp's service stops a run whose Heartbeat is missing at its first check, two minutes in; another run's
            // CheckForBackgroundDownload (ZALDETIA.AutoloaderLib) reads the same file: while the 33 chunks download, a download is running.
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            byte[] content = new byte[3000000];
            new Random(1).NextBytes(content);
            bool running = false;
            System.Threading.Thread checker = new System.Threading.Thread(() =>
            {
                for (int i = 0; i < 600 && !File.Exists(Path.Combine(m_sRoot, "Temp", "a.txt")); i++)
                    System.Threading.Thread.Sleep(50);
                running = new AutoloaderLib.AutoloaderLib(m_sRoot).CheckForBackgroundDownload(true);
            });
            checker.Start();
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.Success }, Run("secret", Convert.ToBase64String(content), true, 1));
            checker.Join();
            Assert.True(running);
            Assert.False(new AutoloaderLib.AutoloaderLib(m_sRoot).CheckForBackgroundDownload(true));
        }

        [Fact]
        public void Run_CanceledFromItsStatusWindow_StopsTheDownload()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "old");
            byte[] content = new byte[3000000];
            new Random(1).NextBytes(content);
            // Cancel is pressed once the window is up and the first of the 33 chunks is on its way.
            System.Threading.Thread canceler = new System.Threading.Thread(() =>
            {
                for (int i = 0; i < 600 && (Status() == null || !Status().UICreated || !File.Exists(Path.Combine(m_sRoot, "Temp", "a.txt"))); i++)
                    System.Threading.Thread.Sleep(50);
                Status().Invoke(new Action(Status().CancelAutoloader));
            });
            canceler.Start();
            Assert.Equal(new[] { (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred }, Run("secret", Convert.ToBase64String(content), true, 1, new[] { "BC", "1" }));
            canceler.Join();
            Assert.Contains("Failed to update file \\a.txt", Log());
            Assert.True(new FileInfo(Path.Combine(m_sRoot, "Temp", "a.txt")).Length < 4000000);
        }
    }
}
