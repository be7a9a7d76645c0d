/*
 * Checks the hand-off of a user name and password over a named pipe. The server writes on a
 * background task while the client reads with the same pipe ID, and both sides are given a timeout
 * of 10000.
 */
using TormeVex.Credentials;
using Xunit;

namespace TormeVex.Tests
{
    /// <summary>A program that starts another hands it the user's credentials over the named pipe.</summary>
    public class CredentialsExchangeTests
    {
        [Fact]
        public void StartedProgramReadsTheCredentialsTheStarterWrites()
        {
            string serverID = "tv" + System.Guid.NewGuid().ToString("N");
            var server = System.Threading.Tasks.Task.Run(() => new NamedPipesCredentialsExchangeServer().WriteData(serverID, new UserInfo { UserName = "ann", Password = "pw" }, 10000));

            UserInfo read = new NamedPipesCredentialsExchangeClient().ReadData(serverID, 10000);
            server.Wait();

            Assert.Equal("ann", read.UserName);
            Assert.Equal("pw", read.Password);
        }
    }
}
