using System;
using System.Collections;
using System.IO;
using System.Xml;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class ManifestTests : IDisposable
    {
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
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        [Fact]
        public void GenerateLocalManifest_ListsFilesWithMD5_LeavingOutDatabasesManifestsAndPKFolders()
        {
            XmlDocument manifest = new XmlDocument();
            manifest.LoadXml(new AutoloaderLib(m_sRoot).GenerateLocalManifest(m_sRoot));

            XmlNodeList files = manifest.SelectNodes("/ZALDETIAManifest/file");
            Assert.Equal(2, files.Count);
            XmlElement a = (XmlElement)manifest.SelectSingleNode("/ZALDETIAManifest/file[@name='" + Path.DirectorySeparatorChar + "a.txt']");
            Assert.NotNull(a);
            Assert.Equal("4", a.GetAttribute("filesize"));
            // MD5 of "same"
            Assert.Equal("51037a4a37730f52c8732586d3aaa316", a.GetAttribute("version"));
        }

        [Fact]
        public void CompareIndividualManifest_ListsChangedAndMissingFiles_NotUnchangedOnes()
        {
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            string local = lib.GenerateLocalManifest(m_sRoot);
            char sep = Path.DirectorySeparatorChar;
            string remote = "<ZALDETIAManifest version=\"1.0\">"
                + "<file name=\"" + sep + "a.txt\" version=\"51037a4a37730f52c8732586d3aaa316\" filesize=\"4\" filechunk=\"1\" />"
                + "<file name=\"" + sep + "BIN" + sep + "b.dll\" version=\"0123456789abcdef0123456789abcdef\" filesize=\"3\" filechunk=\"1\" />"
                + "<file name=\"" + sep + "c.exe\" version=\"fedcba9876543210fedcba9876543210\" filesize=\"2048\" filechunk=\"3\" />"
                + "</ZALDETIAManifest>";

            ArrayList changes = lib.CompareIndividualManifest(local, remote, m_sRoot);

            Assert.Equal(2, changes.Count);
            FileStruct changed = (FileStruct)changes[0];
            FileStruct missing = (FileStruct)changes[1];
            Assert.Equal(sep + "BIN" + sep + "b.dll", changed.FileName);
            Assert.Equal(sep + "c.exe", missing.FileName);
            Assert.Equal(2048, missing.FileSize);
            Assert.Equal(3, missing.FileChunk);
        }
    }
}
