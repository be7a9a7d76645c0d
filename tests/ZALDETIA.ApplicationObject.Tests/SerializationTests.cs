using System;
using Xunit;
using ZALDETIA.User;

namespace ZALDETIA.ApplicationObject.Tests
{
    /// <summary>The app object as ZALDETIA.CallOldParadigm's CallConfigurator hands it to a configurator in another AppDomain (WeltaRia.Client reads it back).</summary>
    public class SerializationTests
    {
        [Fact]
        public void AUserTheCallerDoesNotHandOverIsReadBackFromTheText()
        {
            Guid userID = Guid.NewGuid();
            clsApplicationObject app = new clsApplicationObject { User = new clsUser { UserID = userID, UserName = "ann", Manufacturer = true } };

            // CallConfigurator320 includes the user when it has none of its own to send; the configurator then has none to hand in.
            clsApplicationObject copy = new clsApplicationObject(true);
            copy.LoadSerialization(app.GetSerialization(false, true), new ApplicationObjectCreationParams());

            Assert.Equal(userID, copy.User.UserID);
            Assert.Equal("ann", copy.User.UserName);
            Assert.True(copy.User.Manufacturer);
        }
    }
}
