/*
 * Checks which zip files CheckForZipFileUpdate marks for download. It compares each ZipFile entry
 * of a manifest with the version in the local ZipVersions table. The table records a.zip at 2 and
 * b.zip at 3. The manifest offers a.zip and b.zip at 3, and c.zip, which has no row, at 1. The
 * private method is reached through reflection, and its list of zip files comes back in the first
 * slot of the argument array.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using Xunit;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class ZipFilesTests : IDisposable
    {
        private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "zipfiles_" + Guid.NewGuid().ToString("N"));

        public ZipFilesTests()
        {
            Directory.CreateDirectory(m_sRoot);
            File.WriteAllText(Path.Combine(m_sRoot, "autoloader.config"),
                "<autoloader><servers RemoteServer1=\"http://127.0.0.1:9\" AutoloaderService=\"/AutoloaderServices.asmx\" SecureService=\"/SecureServices.asmx\" /></autoloader>");
        }

        public void Dispose()
        {
            Directory.Delete(m_sRoot, true);
        }

        /// <summary>
        /// The manifest's ZipFiles section lists each zip file of the server's manifest; those newer than
        /// the version the local ZipVersions table records (none: 0) are opened for download.
        /// </summary>
        [Fact]
        public void CheckForZipFileUpdate_OpensTheZipFilesNewerThanTheirLocalVersion()
        {
            // The table is created before the library is built, and the connection is closed
            // before the check runs.
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sRoot, "Braberen.sdf")))
            {
                connection.Open();
                new SQLiteCommand("CREATE TABLE ZipVersions (ID int NOT NULL PRIMARY KEY, FileName nvarchar(255), Version int);"
                    + "INSERT INTO ZipVersions VALUES (1, 'a.zip', 2); INSERT INTO ZipVersions VALUES (2, 'b.zip', 3)", connection).ExecuteNonQuery();
            }
            AutoloaderLib lib = new AutoloaderLib(m_sRoot);
            lib.ParseConfigFile(m_sRoot);
            string manifest = "<ZALDETIAManifest><Versioned><ZipFiles>"
                + "<ZipFile FileName=\"a.zip\" DatabaseVersion=\"3\" Path=\"Zips\" filechunk=\"1\" filesize=\"10\" />"
                + "<ZipFile FileName=\"b.zip\" DatabaseVersion=\"3\" Path=\"Zips\" filechunk=\"1\" filesize=\"10\" />"
                + "<ZipFile FileName=\"c.zip\" DatabaseVersion=\"1\" Path=\"Zips\" filechunk=\"1\" filesize=\"10\" />"
                + "</ZipFiles></Versioned></ZALDETIAManifest>";
            // Invoke writes by-reference arguments back into this array, which is how the list
            // reaches args[0]. The other slots are the manifest, a false flag, an empty string,
            // AutoloaderSectionsThatCanFail.None and null.
            object[] args = { null, manifest, false, string.Empty, AutoloaderLib.AutoloaderSectionsThatCanFail.None, null };

            bool update = (bool)typeof(AutoloaderLib).GetMethod("CheckForZipFileUpdate", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(lib, args);

            Assert.True(update);
            List<ZipFileStruct> zipFiles = (List<ZipFileStruct>)args[0];
            // a.zip (3 over 2) and c.zip (1 over 0) are opened. b.zip's 3 equals its recorded 3,
            // so it stays closed.
            Assert.Equal(new[] { "a.zip:True", "b.zip:False", "c.zip:True" }, zipFiles.Select(z => z.FileName + ":" + z.Open).ToArray());
        }
    }
}
