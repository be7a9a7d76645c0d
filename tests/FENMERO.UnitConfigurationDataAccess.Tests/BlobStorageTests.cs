/*
 * Checks that asking whether a unit hash exists sends one HEAD request to the blob container. The
 * request path is built from the configured location, a unitconfigurations folder and a blob named
 * from the trimmed hash and its number, with the access token appended as the query. An
 * HttpListener on the loopback answers that single request on a background task and hands back the
 * method and path it saw.
 */
using System.Net;
using System.Threading.Tasks;
using Xunit;
using ProviderTypes = FENMERO.UnitConfigurationDataAccess.Configuration.BlobConfiguration.ProviderTypes;

namespace FENMERO.UnitConfigurationDataAccess.Tests
{
    public class BlobStorageTests
    {
        // The container URL keeps the location's host but not its port, so the blob service here
        // listens on port 80 of this machine.
        [Fact]
        public void UnitHashExists_AsksTheContainerForTheHashsConfigurationUnderTheFolder()
        {
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:80/");
            listener.Start();
            try
            {
                // Only one request is taken. The reply is a 200 with a block-blob type header, and
                // the request line is returned for the assertions.
                Task<string> asked = Task.Run(() =>
                {
                    HttpListenerContext context = listener.GetContext();
                    string request = context.Request.HttpMethod + " " + context.Request.Url.PathAndQuery;
                    context.Response.StatusCode = 200;
                    context.Response.AddHeader("x-ms-blob-type", "BlockBlob");
                    context.Response.Close();
                    return request;
                });
                var data = new DataAccess(new Configuration(new Configuration.SqlConfiguration("Data Source=127.0.0.1"),
                    new Configuration.BlobConfiguration(ProviderTypes.Azure, "http://127.0.0.1/container/customer/", "?sv=2019-02-02&sp=r&sig=abc", null)));

                Assert.True(data.BlobDataAccess.UnitHashExists(" ABC ", 7, false));
                // The wait is bounded at ten seconds, so a request that never arrives fails the
                // test instead of hanging it.
                Assert.True(asked.Wait(10000));
                // The hash is trimmed and joined to its number with a hyphen: " ABC " and 7 give
                // ABC-7.
                Assert.StartsWith("HEAD /container/customer/unitconfigurations/ABC-7?", asked.Result);
                Assert.Contains("sig=abc", asked.Result);
            }
            finally
            {
                listener.Close();
            }
        }
    }
}
