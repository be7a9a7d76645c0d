using System;
using WeltaRia.Data;
using Xunit;
using ZALDETIA.User;

namespace ZALDETIA.UserManagement.Tests
{
    public class ConfiguratorUserTests
    {
        /// <summary>
        /// The user a configurator gets as text (016's UserObj, read back by 172) keeps its configurator
        /// security, whose name/values a brand's data access hands the PK (140: ConfigNameValue of the user's).
        /// </summary>
        [Fact]
        public void UserHandedToAConfiguratorKeepsItsConfiguratorNameValues()
        {
            clsUser user = new clsUser { UserID = Guid.NewGuid(), ConfiguratorSecurityXML = "<ZALDETIASecurity><ConfiguratorNameValues><ConfiguratorNameValue><Name>ShowCost</Name><Value>1</Value></ConfiguratorNameValue></ConfiguratorNameValues></ZALDETIASecurity>" };
            clsUser copy = new clsUser();

            copy.LoadSerialization(user.GetSerialization());

            Assert.Equal("1", new ConfigNameValue(copy.ConfiguratorSecurityXML).Values["ShowCost"]);
        }
    }
}
