/*
 * Checks that the status window loads its branding logo from the image folder it is given. The
 * first test names a logo directly; the second lets a config that names no branding choose the
 * logo and the progress text. Each test instance makes its own temporary folder in the constructor
 * and deletes it on Dispose, so no test sees another's files. The 3 by 2 bitmap written there is
 * recognised by its size, which is read from the window's private picture box through reflection.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class BrandingTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID in N form (32 hex digits, no hyphens) gives every test instance its own
        /// folder under the temp path.
        /// </summary>
        private readonly string m_sImages = Path.Combine(Path.GetTempPath(), "branding_" + Guid.NewGuid().ToString("N"));

        public BrandingTests()
        {
            Directory.CreateDirectory(m_sImages);
        }

        public void Dispose()
        {
            // The recursive flag also removes the logo and config files the tests write.
            Directory.Delete(m_sImages, true);
        }

        [Fact]
        public void TheStatusWindowShowsTheBrandingLogoFromItsImageFolder()
        {
            using (Bitmap logo = new Bitmap(3, 2))
            {
                logo.Save(Path.Combine(m_sImages, "dealer.png"), ImageFormat.Png);
            }
            using (AutoloaderStatus status = new AutoloaderStatus(new BrandingConfiguration(), m_sImages))
            {
                status.SetApplicationLogo("dealer.png");

                // picParadigmPlus is private, so it is read by reflection. If the field is
                // renamed, GetField returns null and the test fails with a NullReferenceException
                // instead of a clear assertion.
                PictureBox picture = (PictureBox)typeof(AutoloaderStatus).GetField("picParadigmPlus", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(status);
                Assert.Equal(new Size(3, 2), picture.Image.Size);
            }
        }

        /// <summary>
        /// A config that names no branding keeps the defaults of AutoloaderLib's config reader: the status window
        /// names Paradigm+ and shows application.jpg from its image folder.
        /// </summary>
        [Fact]
        public void TheStatusWindowTakesTheDefaultBrandingWhenTheConfigNamesNone()
        {
            using (Bitmap logo = new Bitmap(3, 2))
            {
                logo.Save(Path.Combine(m_sImages, "application.jpg"), ImageFormat.Jpeg);
            }
            File.WriteAllText(Path.Combine(m_sImages, "autoloader.config"), "<autoloader><servers RemoteServer1=\"http://127.0.0.1:9\" /></autoloader>");
            AutoloaderLib lib = new AutoloaderLib(m_sImages);
            bool newConfigFile = false;
            // ParseConfigFile is given the folder with a trailing separator. Its ref flag is not
            // checked here.
            lib.ParseConfigFile(m_sImages + Path.DirectorySeparatorChar, ref newConfigFile);

            using (AutoloaderStatus status = new AutoloaderStatus(lib.BrandingConfiguration, m_sImages))
            {
                // The window is shown before its fields are read. The first test instead reads the
                // picture straight after SetApplicationLogo.
                status.Show();

                Label progress = (Label)typeof(AutoloaderStatus).GetField("lblProgress", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(status);
                PictureBox picture = (PictureBox)typeof(AutoloaderStatus).GetField("picParadigmPlus", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(status);
                Assert.Equal("Please wait while Autoloader updates Paradigm+...", progress.Text);
                Assert.Equal(new Size(3, 2), picture.Image.Size);
            }
        }
    }
}
