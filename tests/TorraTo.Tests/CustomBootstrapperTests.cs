using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using GarvaFen;
using Xunit;
using ZALDETIA.AdministrativeUI.CustomUI;
using ZALDETIA.ApplicationConfiguration;

namespace TorraTo.Tests
{
    /// <summary>GarvaFen's custom UI, as the client's screens load their custom regions from it.</summary>
    public class CustomBootstrapperTests
    {
        [Fact]
        public void TheClientShippingRegionLoadsTorraTosModuleByNameWithTheScreensParameters()
        {
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            var oTab = new TabPage();

            // ZALDETIA.AdministrativeUI's client tab: no module is catalogued for it, so no region and no control.
            Assert.Null(oBootstrapper.LoadCustomRegion(oTab, "CustomClientModule", null));

            // The module is created from its assembly and class name and handed the screen's
            // parameters: none are refused, and the zones are read from the server database.
            Exception oNone = Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(oTab, "CustomClientShippingModule", null));
            Assert.Equal("The Client Shipping module parameters cannot be null.", oNone.Message);
            var oParameters = new CustomClientShippingParameters { AppConfig = new clsApplicationConfiguration(null) };
            Assert.ThrowsAny<InvalidOperationException>(() => oBootstrapper.LoadCustomRegion(oTab, "CustomClientShippingModule", oParameters));
            Assert.Empty(oTab.Controls);
        }
    }
}
