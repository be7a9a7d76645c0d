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

    public interface IHttpProvider
    {
        Task<HttpResponseMessage> SendAsync(HttpRequestMessage request);
    }

    public class GraphServiceClient
    {
        static readonly HttpClient http = new HttpClient();
        internal static readonly JsonSerializerSettings Json = new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore };

        public GraphServiceClient(IAuthenticationProvider authenticationProvider, IHttpProvider httpProvider = null)
        {
            AuthenticationProvider = authenticationProvider;
            HttpProvider = httpProvider;
        }

        public string BaseUrl { get; set; } = "https://graph.microsoft.com/v1.0";
        public IAuthenticationProvider AuthenticationProvider { get; }
        public IHttpProvider HttpProvider { get; }

        public SitesRequestBuilder Sites => new SitesRequestBuilder(this, BaseUrl + "/sites");

        internal async Task<T> SendAsync<T>(HttpMethod method, string url, object body)
        {
            var request = new HttpRequestMessage(method, url);
            if (body != null)
                request.Content = new StringContent(JsonConvert.SerializeObject(body, Json), Encoding.UTF8, "application/json");
            if (AuthenticationProvider != null)
                await AuthenticationProvider.AuthenticateRequestAsync(request).ConfigureAwait(false);
            HttpResponseMessage response = HttpProvider != null
                ? await HttpProvider.SendAsync(request).ConfigureAwait(false)
                : await http.SendAsync(request).ConfigureAwait(false);
            string text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            if (!response.IsSuccessStatusCode)
                throw new HttpRequestException(string.Format("Code: {0}\nMessage: {1}", (int)response.StatusCode, text));
            return JsonConvert.DeserializeObject<T>(text, Json);
        }
    }
}
