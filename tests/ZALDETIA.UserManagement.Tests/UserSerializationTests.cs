using System;
using Xunit;
using ZALDETIA.User;

namespace ZALDETIA.UserManagement.Tests
{
    public class UserSerializationTests
    {
        /// <summary>The user a configurator gets as text (UserObj) works in local mode as the caller's does.</summary>
        [Fact]
        public void UserHandedToAConfiguratorKeepsItsLocalMode()
        {
            clsUser user = new clsUser { UserID = Guid.NewGuid(), Manufacturer = true, LocalMode = true, SecurityXML = "<ZALDETIASecurity><ManageUsers value=\"1\" /></ZALDETIASecurity>" };
            clsUser copy = new clsUser();

            copy.LoadSerialization(user.GetSerialization());

            Assert.Equal(user.UserID, copy.UserID);
            Assert.True(copy.Manufacturer);
            Assert.True(copy.LocalMode);
            Assert.True(copy.ValidateSecurity("ManageUsers"));
        }
    }
}
