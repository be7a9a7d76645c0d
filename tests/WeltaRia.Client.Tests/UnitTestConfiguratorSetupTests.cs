/*
 * Loads a user into a PreloadedUserClientQuote for the test harness tool, then sets up a fresh
 * configurator from it. It checks that the configurator holds that same user object, the user's
 * configurator security text and a client object, and that adding parts is allowed.
 */
using System;
using WeltaRia;
using Xunit;
using ZALDETIA.User;

namespace WeltaRia.Client.Tests
{
    public class UnitTestConfiguratorSetupTests
    {
        [Fact]
        public void PreloadedUserAndEmptyClientAreHandedToTheConfigurator()
        {
            clsUser user = new clsUser { UserID = Guid.NewGuid(), UserName = "tester", SecurityXML = "<Security><ShowPartsInUXConfigurator Value=\"1\" /></Security>", ConfiguratorSecurityXML = "<ConfiguratorSecurity />" };
            PreloadedUserClientQuote preloaded = new PreloadedUserClientQuote();
            preloaded.Load(new PKToolsConfig(PKToolsConfig.PKTools.PKTestHarness), null, null, user, Guid.Empty, null, DateTime.Today, null, null);

            WindowAndDoorConfigurator noDomain = new WindowAndDoorConfigurator();
            preloaded.SetupConfigurator(noDomain, true, true, true);
            Assert.Same(user, noDomain.UserObjNoDomain);
            Assert.True(noDomain.CanAddParts);
            Assert.Equal("<ConfiguratorSecurity />", noDomain.UserXML);
            Assert.NotNull(noDomain.ClientInfoNoDomain);
        }
    }
}
