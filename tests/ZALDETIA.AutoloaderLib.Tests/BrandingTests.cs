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
        private readonly string m_sImages = Path.Combine(Path.GetTempPath(), "branding_" + Guid.NewGuid().ToString("N"));

        public BrandingTests()
        {
            Directory.CreateDirectory(m_sImages);
        }

        public void Dispose()
        {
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

                PictureBox picture = (PictureBox)typeof(AutoloaderStatus).GetField("picParadigmPlus", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(status);
                Assert.Equal(new Size(3, 2), picture.Image.Size);
            }
        }
    }
}
