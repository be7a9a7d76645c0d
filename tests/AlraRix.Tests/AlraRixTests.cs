/*
 * Tests the Azure sign-in helpers and the ClientIDOverride setting read from a Milenix XML
 * element.
 */
using System.Xml;
using TormeVex.Security;
using Xunit;

namespace AlraRix.Tests
{
    public class AzureLoginHelpersTests
    {
        [Fact]
        public void AppearsToBeAzureLogin_NeedsAnEmailWhosePasswordIsItsOwnEncryption()
        {
            string user = "jane.doe@example.com";
            string password = new Encryption().Encrypt(user);

            // The password must be the user's own Encrypt result, and the user must have an @:
            // "jane.doe" fails even with its own encryption.
            Assert.True(AzureLoginHelpers.AppearsToBeAzureLogin(user, password));
            Assert.False(AzureLoginHelpers.AppearsToBeAzureLogin(user, "secret"));
            Assert.False(AzureLoginHelpers.AppearsToBeAzureLogin("jane.doe", new Encryption().Encrypt("jane.doe")));
        }

        [Fact]
        public void AuthenticateAgainstAzure_WithoutSignIn_ReturnsNoTokenAndTheInteractiveError()
        {
            string error;
            // No token can be had without an interactive sign-in, so the result is null and the
            // error carries that prefix.
            Assert.Null(AzureLoginHelpers.AuthenticateAgainstAzure(out error));
            Assert.StartsWith("Error Acquiring Token:", error);
        }
    }

    public class MilenixCustomConfigurationTests
    {
        [Fact]
        public void LoadXML_TakesTheClientIdOverrideOnlyOnce()
        {
            var doc = new XmlDocument();
            // ClientIDOverride is not the first child, so LoadXML must find it among the element's
            // children.
            doc.LoadXml("<Milenix><Other>x</Other><ClientIDOverride>client-1</ClientIDOverride></Milenix>");
            var oldApp = AzureLoginHelpers.PublicClientApp;

            MilenixCustomConfiguration.LoadXML(doc.DocumentElement);
            Assert.Equal("client-1", MilenixCustomConfiguration.ClientIDOverride);
            // Taking the override also puts a new PublicClientApp in place.
            Assert.NotSame(oldApp, AzureLoginHelpers.PublicClientApp);

            doc.LoadXml("<Milenix><ClientIDOverride>client-2</ClientIDOverride></Milenix>");
            // The setting is static and kept after the first load, so client-2 is ignored.
            MilenixCustomConfiguration.LoadXML(doc.DocumentElement);
            Assert.Equal("client-1", MilenixCustomConfiguration.ClientIDOverride);
        }
    }
}
