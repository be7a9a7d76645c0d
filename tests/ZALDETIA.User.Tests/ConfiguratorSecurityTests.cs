using System.Xml;
using Xunit;
using ZALDETIA.User;

namespace ZALDETIA.User.Tests
{
    public class ConfiguratorSecurityTests
    {
        /// <summary>
        /// The quote header's configurator values (ParadigmPlus's UpdateUserSecurityWithQuoteHeaderSettings) go into the
        /// client's configurator security in the form the server keeps them (ZALDETIA.PKTesting, ZALDETIA.AdministrativeUI): an entry of that name is
        /// updated, a new name added; they were written as elements of their own name, which nothing reads.
        /// </summary>
        [Fact]
        public void AQuoteHeadersConfiguratorValueUpdatesTheClientsNameValueOfThatName()
        {
            clsUser user = new clsUser { ConfiguratorSecurityXML = "<ZALDETIASecurity><ConfiguratorNameValues><ConfiguratorNameValue><Name>ShowCost</Name><Value>0</Value></ConfiguratorNameValue></ConfiguratorNameValues></ZALDETIASecurity>" };

            user.UpdateUserSecurityForConfigurator("ShowCost", "1");
            user.UpdateUserSecurityForConfigurator("Region", "East");

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(user.ConfiguratorSecurityXML);
            XmlNodeList values = doc.SelectNodes("/ZALDETIASecurity/ConfiguratorNameValues/ConfiguratorNameValue");
            Assert.Equal(2, values.Count);
            Assert.Equal("ShowCost1", values[0]["Name"].InnerText + values[0]["Value"].InnerText);
            Assert.Equal("RegionEast", values[1]["Name"].InnerText + values[1]["Value"].InnerText);
        }

        /// <summary>
        /// A right held only for one dealer vendor (155 checks two-step per line's vendor) is no
        /// grant for another: its VendorID was read as its value, so vendor 7's refusal granted vendor 8.
        /// </summary>
        [Fact]
        public void ARightRefusedForOneVendorIsNotGrantedForAnother()
        {
            clsUser user = new clsUser { SecurityXML = "<ZALDETIASecurity><TwoStep VendorID=\"7\" value=\"0\" /></ZALDETIASecurity>" };

            Assert.False(user.ValidateSecurity("TwoStep", 8));
        }
    }
}
