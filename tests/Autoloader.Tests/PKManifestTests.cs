/*
 * Checks that PKManifest.xml, once written by Autoloader's private SaveSecondaryManifest, has one
 * downloaded file marked closed by UpdateFilesManifest while the others stay open.
 */
using System;
using System.IO;
using System.Reflection;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader.Tests
{
    public class PKManifestTests
    {
        /// <summary>
        /// The PK files to fetch are listed in PKManifest.xml, and each one downloaded is closed there by the
        /// Autoloader's UpdateFilesManifest, as its chunked PK downloads call it.
        /// </summary>
        [Fact]
        public void ADownloadedPKFileIsClosedInThePKManifest()
        {
            string root = Path.Combine(Path.GetTempPath(), "autoloader_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(root);
            Autoloader autoloader = new Autoloader(root, new[] { "demo", "secret" });
            // Both methods are private, so they are found and called by reflection; an exception
            // inside them comes back wrapped in a TargetInvocationException.
            BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
            FileStructList files = new FileStructList { new FileStruct { FileName = @"\Configurators\DR\pk12\a.zip" }, new FileStruct { FileName = @"\Configurators\DR\pk12\b.zip" } };
            typeof(Autoloader).GetMethod("SaveSecondaryManifest", flags).Invoke(autoloader, new object[] { "PKManifest.xml", files });
            // Only a.zip is closed, so b.zip shows that the other entries are left as they were.
            typeof(Autoloader).GetMethod("UpdateFilesManifest", flags).Invoke(autoloader, new object[] { files[0].FileName, root + @"\PKManifest.xml" });
            string manifest = File.ReadAllText(Path.Combine(root, "PKManifest.xml"));
            // The manifest is read into memory first, so the folder can be deleted before the
            // asserts, and it is gone even if one of them fails.
            Directory.Delete(root, true);
            Assert.Contains("name=\"\\Configurators\\DR\\pk12\\a.zip\" status=\"closed\"", manifest);
            Assert.Contains("name=\"\\Configurators\\DR\\pk12\\b.zip\" status=\"open\"", manifest);
        }
    }
}
