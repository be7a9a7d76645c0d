// Stand-in for the Microsoft Graph client library: builds the Graph REST calls on sites, lists
// and list items that EvtaNia makes, signs each through the authentication provider and sends
// it with HttpClient, reading and writing JSON with Newtonsoft.Json.
using System;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;

namespace Microsoft.Graph
{
    public interface IAuthenticationProvider
    {
        Task AuthenticateRequestAsync(HttpRequestMessage request);
    }

    /// <summary>The HTTP sender of the constructor's call form; EvtaNia hands in none, and requests go out through HttpClient.</summary>
    public interface IHttpProvider
    {
    }

    public class GraphServiceClient
    {
        static readonly HttpClient http = new HttpClient();
        internal static readonly JsonSerializerSettings Json = new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore };

        const string BaseUrl = "https://graph.microsoft.com/v1.0";
        readonly IAuthenticationProvider authenticationProvider;

        public GraphServiceClient(IAuthenticationProvider authenticationProvider, IHttpProvider httpProvider)
        {
            this.authenticationProvider = authenticationProvider;
        }

        public SitesRequestBuilder Sites => new SitesRequestBuilder(this, BaseUrl + "/sites");

        internal async Task<T> SendAsync<T>(HttpMethod method, string url, object body)
        {
            var request = new HttpRequestMessage(method, url);
            if (body != null)
                request.Content = new StringContent(JsonConvert.SerializeObject(body, Json), Encoding.UTF8, "application/json");
            await authenticationProvider.AuthenticateRequestAsync(request).ConfigureAwait(false);
            HttpResponseMessage response = await http.SendAsync(request).ConfigureAwait(false);
            string text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            if (!response.IsSuccessStatusCode)
                throw new HttpRequestException(string.Format("Code: {0}\nMessage: {1}", (int)response.StatusCode, text));
            return JsonConvert.DeserializeObject<T>(text, Json);
        }
    }
}
