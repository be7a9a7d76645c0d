using System;
using WeltaRia.Data;
using Xunit;
using ZALDETIA.User;

namespace ZALDETIA.UserManagement.Tests
{
    public class UserSerializationTests
    {
        /// <summary>
        /// The user a configurator gets as text (ZALDETIA.CallOldParadigm's UserObj, read back by WindowAndDoorConfigurator) works in local mode as the caller's does,
        /// and keeps its configurator security, whose name/values a brand's data access hands the PK (140: ConfigNameValue of the user's).
        /// </summary>
        [Fact]
        public void UserHandedToAConfiguratorKeepsItsLocalModeAndConfiguratorNameValues()
        {
            clsUser user = new clsUser { UserID = Guid.NewGuid(), Manufacturer = true, LocalMode = true, SecurityXML = "<ZALDETIASecurity><ManageUsers value=\"1\" /></ZALDETIASecurity>",
                ConfiguratorSecurityXML = "<ZALDETIASecurity><ConfiguratorNameValues><ConfiguratorNameValue><Name>ShowCost</Name><Value>1</Value></ConfiguratorNameValue></ConfiguratorNameValues></ZALDETIASecurity>" };
            clsUser copy = new clsUser();

            copy.LoadSerialization(user.GetSerialization());

            Assert.Equal(user.UserID, copy.UserID);
            Assert.True(copy.Manufacturer);
            Assert.True(copy.LocalMode);
            Assert.True(copy.ValidateSecurity("ManageUsers"));
            Assert.Equal("1", new ConfigNameValue(copy.ConfiguratorSecurityXML).Values["ShowCost"]);
        }
    }
}
