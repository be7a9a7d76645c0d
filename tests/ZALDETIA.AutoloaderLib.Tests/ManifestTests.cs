/*
 * Tests how AutoloaderLib builds a local manifest from the files on disk that the server's
 * manifest names. It also compares that manifest with the server's to list the files to download,
 * and locks a data cache folder for reading or writing. The constructor lays out a fixed tree: an
 * unchanged a.txt, a bin\b.dll, a database file, a manifest file, a pk12 folder and a config whose
 * server address refuses connections. ServerManifest and Entry build server manifests as strings.
 * Each test calls CompareManifests, expecting its WebException, before CompareIndividualManifest.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Xml;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class ManifestTests : IDisposable
    {
        /// <summary>
        /// Each test instance has its own folder, removed with all its contents on Dispose.
        /// </summary>
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "autoloaderlib_" + Guid.NewGuid().ToString("N"));

        public ManifestTests()
        {
            Directory.CreateDirectory(Path.Combine(m_sRoot, "bin"));
            Directory.CreateDirectory(Path.Combine(m_sRoot, "pk12"));
            File.WriteAllText(Path.Combine(m_sRoot, "a.txt"), "same");
            File.WriteAllText(Path.Combine(m_sRoot, "bin", "b.dll"), "old");
            File.WriteAllText(Path.Combine(m_sRoot, "Braberen.mdb"), "database");
            File.WriteAllText(Path.Combine(m_sRoot, "ZALDETIAManifest.xml"), "<x/>");
            File.WriteAllText(Path.Combine(m_sRoot, "pk12", "pk.dll"), "product knowledge");
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"),
                "<autoloader><servers RemoteServer1=\"http://127.0.0.1:9\" AutoloaderService=\"/AutoloaderServices.asmx\" SecureService=\"/SecureServices.asmx\" /></autoloader>");
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        /// <summary>
        /// Entries are added in the order given, inside one Files element. They are raw XML, so a
        /// name holding a quote or ampersand would break the document.
        /// </summary>
        private static string ServerManifest(params string[] files)
        {
            string manifest = "<ZALDETIAManifest version=\"1.0\"><Files>";
            foreach (string file in files)
                manifest += file;
            return manifest + "</Files></ZALDETIAManifest>";
        }

        /// <summary>
        /// Values go into the attributes unescaped, and size and chunks become decimal text.
        /// </summary>
        private static string Entry(string name, string version, int size, int chunks)
        {
            return "<file name=\"" + name + "\" version=\"" + version + "\" filesize=\"" + size + "\" filechunk=\"" + chunks + "\" />";
        }

        [Fact]
        public void GenerateLocalManifest_HashesTheServersFilesThatExist_LeavingOutDatabasesAndPKFolders()
        {
            // A backslash, not Path.DirectorySeparatorChar, is used, matching the manifest names
            // whatever the platform.
            char sep = '\\';
            string server = ServerManifest(Entry(sep + "a.txt", "x", 4, 1), Entry(sep + "Braberen.mdb", "x", 8, 1),
                Entry(sep + "pk12" + sep + "pk.dll", "x", 17, 1), Entry(sep + "missing.dll", "x", 1, 1));

            XmlDocument manifest = new XmlDocument();
            manifest.LoadXml(new AutoloaderLib(m_sRoot).GenerateLocalManifest(m_sRoot, server));

            XmlNodeList files = manifest.SelectNodes("/ZALDETIAManifest/file");
            // Of the four entries only a.txt comes back. The .mdb database, the file inside the
            // pk12 folder and the file missing from disk are all left out.
            Assert.Equal(1, files.Count);
            XmlElement a = (XmlElement)files[0];
            Assert.Equal(sep + "a.txt", a.GetAttribute("name"));
            Assert.Equal("4", a.GetAttribute("filesize"));
            // The version is the file's hash. A second instance computes the expected value, so
            // the check does not depend on the first instance's state.
            Assert.Equal(new AutoloaderLib(m_sRoot).GenerateHashValue(Path.Combine(m_sRoot, "a.txt")), a.GetAttribute("version"));
        }

        /// <summary>
        /// A files group for a culture that is not installed is passed over whole, and the entry
        /// right after it is still listed.
        /// </summary>
        [Fact]
        public void GenerateLocalManifest_SkipsAnUninstalledCulturesGroup_KeepingTheEntryAfterIt()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "fr.txt"), "french");
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            // The installed cultures, as CompareAllManifests reads them from the Localizations table.
            typeof(AutoloaderLib).GetField("m_alLocalizations", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .SetValue(lib, new System.Collections.Generic.List<string> { "en-US" });
            // fr.txt exists on disk, so only its group's culture can be what leaves it out.
            string server = ServerManifest("<files culture=\"fr-FR\">" + Entry("\\fr.txt", "x", 6, 1) + "</files>", Entry("\\a.txt", "x", 4, 1));

            XmlDocument manifest = new XmlDocument();
            manifest.LoadXml(lib.GenerateLocalManifest(m_sRoot, server));

            Assert.Equal("\\a.txt", ((XmlElement)Assert.Single(manifest.SelectNodes("/ZALDETIAManifest/file").Cast<XmlNode>())).GetAttribute("name"));
        }

        [Fact]
        public void CompareIndividualManifest_ListsChangedAndMissingFiles_NotUnchangedOnes()
        {
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            // The one-argument ParseConfigFile overload loads the config the constructor wrote.
            lib.ParseConfigFile(m_sRoot);
            char sep = '\\';
            // Giving the server entry a.txt's own hash makes a.txt count as unchanged.
            string same = lib.GenerateHashValue(Path.Combine(m_sRoot, "a.txt"));
            // b.dll gets a version unlike its hash, and c.exe is not on disk. The 2048 bytes and 3
            // chunks of c.exe should carry through to its result entry.
            string remote = ServerManifest(Entry(sep + "a.txt", same, 4, 1), Entry(sep + "bin" + sep + "b.dll", "0123456789abcdef", 3, 1),
                Entry(sep + "c.exe", "fedcba9876543210", 2048, 3));
            string local = lib.GenerateLocalManifest(m_sRoot, remote);
            // The comparison sets the Autoloader's own files aside by the server's list of them;
            // with no server (the config's address refuses) that list comes back empty.
            Assert.Throws<System.Net.WebException>(() => lib.CompareManifests(local, remote, m_sRoot));

            // The results are read by position, in the server manifest's order: changed b.dll,
            // then missing c.exe.
            ArrayList changes = lib.CompareIndividualManifest(local, remote, m_sRoot);

            Assert.Equal(2, changes.Count);
            FileStruct changed = (FileStruct)changes[0];
            FileStruct missing = (FileStruct)changes[1];
            Assert.Equal(sep + "bin" + sep + "b.dll", changed.FileName);
            Assert.Equal(sep + "c.exe", missing.FileName);
            Assert.Equal(2048, missing.FileSize);
            Assert.Equal(3, missing.FileChunk);
        }

        /// <summary>
        /// With UseSCCM, application files come through SCCM: only the config's SCCMExceptionFiles (names
        /// or wildcards, in any case) are still listed for the Autoloader to fetch.
        /// </summary>
        [Fact]
        public void CompareIndividualManifest_WithSCCM_ListsOnlyTheExceptionFiles()
        {
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"), "<autoloader><servers RemoteServer1=\"http://127.0.0.1:9\" AutoloaderService=\"/AutoloaderServices.asmx\" " +
                "SecureService=\"/SecureServices.asmx\" UseSCCM=\"true\" SCCMExceptionFiles=\"C*.EXE|bin\\other.dll\" /></autoloader>");
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            lib.ParseConfigFile(m_sRoot);
            char sep = '\\';
            string remote = ServerManifest(Entry(sep + "bin" + sep + "b.dll", "0123456789abcdef", 3, 1), Entry(sep + "c.exe", "fedcba9876543210", 2048, 3));

            string local = lib.GenerateLocalManifest(m_sRoot, remote);
            Assert.Throws<System.Net.WebException>(() => lib.CompareManifests(local, remote, m_sRoot));

            ArrayList changes = lib.CompareIndividualManifest(local, remote, m_sRoot);

            // b.dll is changed but still left out, because no exception entry matches it.
            Assert.Equal(sep + "c.exe", ((FileStruct)Assert.Single(changes)).FileName);
        }

        /// <summary>
        /// Run from the service, a file that needs updating is listed only when the data cache lacks it:
        /// IsCacheDataValid reports a cache folder holding the version's chunks as WRITE_LOCK_EXISTS.
        /// </summary>
        [Fact]
        public void CompareIndividualManifest_FromTheService_LeavesOutAChangedFileTheDataCacheHolds()
        {
            // The cache folder is named after the file. It holds a File.ver with the server's
            // version after a v2: prefix, and one chunk file for each of c.exe's three chunks.
            string cache = Path.Combine(m_sRoot, "cache", "c.exe");
            Directory.CreateDirectory(cache);
            File.WriteAllText(Path.Combine(cache, "File.ver"), "v2:fedcba9876543210");
            for (int i = 0; i < 3; i++)
                File.WriteAllText(Path.Combine(cache, "c.exe.zip." + i), "chunk");
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            lib.DataCacheDirectory = Path.Combine(m_sRoot, "cache");
            // The flag is set before the config is parsed and the manifests are compared.
            lib.RunningFromService = true;
            lib.ParseConfigFile(m_sRoot);
            char sep = '\\';
            string remote = ServerManifest(Entry(sep + "bin" + sep + "b.dll", "0123456789abcdef", 3, 1), Entry(sep + "c.exe", "fedcba9876543210", 2048, 3));
            string local = lib.GenerateLocalManifest(m_sRoot, remote);
            Assert.Throws<System.Net.WebException>(() => lib.CompareManifests(local, remote, m_sRoot));

            ArrayList changes = lib.CompareIndividualManifest(local, remote, m_sRoot);

            // c.exe is left out because its cache folder holds the version and its chunks. b.dll
            // has no cache folder, so it stays listed.
            Assert.Equal(sep + "bin" + sep + "b.dll", ((FileStruct)Assert.Single(changes)).FileName);
        }

        [Fact]
        public void GetCacheLock_ReadsAFolderHoldingTheVersion_FillsOneThatDoesNot_AndRefusesASecondWriter()
        {
            string folder = Path.Combine(m_sRoot, "cache", "pk7");
            Directory.CreateDirectory(folder);
            // The folder records version 7 and holds the chunk files pk7.zip.1 and pk7.zip.2.
            File.WriteAllText(Path.Combine(folder, "File.ver"), "v2:7");
            for (int i = 1; i <= 2; i++)
                File.WriteAllText(Path.Combine(folder, "pk7.zip." + i), "chunk");
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            lib.DataCacheDirectory = Path.Combine(m_sRoot, "cache");
            lib.ParseConfigFile(m_sRoot);
            var errors = new System.Collections.Generic.List<string>();
            string read = string.Empty, write = string.Empty;

            // Version 7 is what the folder holds, so this call returns a read lock and no write
            // lock. RemoveLock then releases the read lock.
            Assert.True(lib.GetCacheLock(null, ref read, ref write, "\\pk7", "pk7.zip.", 2, "7", 10, ref errors));
            Assert.Equal(string.Empty, write);
            Assert.True(lib.RemoveLock(read));
            // read is cleared so the next call starts with no lock path.
            read = string.Empty;
            Assert.True(lib.GetCacheLock(null, ref read, ref write, "\\pk7", "pk7.zip.", 2, "8", null, ref errors));
            Assert.Equal(string.Empty, read);
            // Version 8 is not in the folder, so a write lock is taken. Afterwards the folder
            // holds only the write lock's file; File.ver and the chunks are gone.
            Assert.Equal(new[] { Path.GetFileName(write) }, Directory.GetFiles(folder).Select(Path.GetFileName));
            string second = string.Empty;
            // While the first write lock is held, a second writer is refused and gets no lock
            // path.
            Assert.False(lib.GetCacheLock(null, ref read, ref second, "\\pk7", "pk7.zip.", 2, "8", null, ref errors));
            Assert.Equal(string.Empty, second);
        }
    }
}
