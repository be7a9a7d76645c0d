/*
 * Reads AlveVioCustomParadigmConfig from the CustomXML that HeaderApp writes into the application
 * configuration. It checks field names, visibility, read-only flags and the lead-time brand list,
 * and how the taken-by list depends on the user's rights.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.LocalDataAccess.Tests;

namespace ZALDETIA.BaseQuoteHeaderCustomControl.Tests
{
    public class CustomConfigurationTests
    {
        [Fact]
        public void TheCustomConfigurationGivesTheHeadersListsAndFieldsAndKeepsTheERPNumberReadOnly()
        {
            using (LocalDatabase db = new LocalDatabase())
            {
                var app = HeaderApp.Create(db, "");
                AlveVioCustomParadigmConfig config = new AlveVioCustomParadigmConfig(app.AppConfig.CustomXML);

                Assert.Equal("Crating:", config.PackagingField.Name);
                // Customer Care has no entry in the XML, so its name and visibility here are the
                // config's own values.
                Assert.Equal("Customer Care:", config.CustomerCareField.Name);
                Assert.True(config.CustomerCareField.Visible);
                Assert.False(config.OrderedByField.ReadOnly);
                Assert.Equal("ERP #", config.ERPNumberField.Name);
                // The XML asks for ERPNumber with ReadOnly false and an override right. The config
                // still reports it read-only inside and out, with no override right.
                Assert.True(config.ERPNumberField.ReadOnly);
                Assert.True(config.ERPNumberField.ReadOnlyExternal);
                Assert.Equal("", config.ERPNumberField.OverrideEditSecurity);
                Assert.Equal(new[] { "3", "7" }, config.BrandsForLeadTime);

                // The taken-by list offers Bob only to users holding his option's right.
                ComboBox box = new ComboBox();
                config.TakenByOptions.PopulateComboBox(box, app.User, true);
                Assert.Equal(new[] { "", "Ann" }, box.Items.Cast<string>());
                app.User.SecurityXML = "<Security><CALRILIN_TakeOrders Value=\"1\" /></Security>";
                // The repopulated box holds three items, not five, so PopulateComboBox clears it
                // first.
                config.TakenByOptions.PopulateComboBox(box, app.User, true);
                Assert.Equal(new[] { "", "Ann", "Bob" }, box.Items.Cast<string>());
            }
        }
    }
}
