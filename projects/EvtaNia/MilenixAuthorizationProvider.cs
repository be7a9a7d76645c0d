/*
 * Supplies the bearer header for each Graph request, getting an app-only token through the
 * client-credentials grant and reusing it until it expires.
 */
using System.Threading.Tasks;
using Microsoft.Graph;
using Microsoft.IdentityModel.Clients.ActiveDirectory;
using System.Net.Http.Headers;

namespace EvtaNia
{
    public class MilenixAuthorizationProvider : IAuthenticationProvider
    {
      
        
        public const string authority = "https://login.microsoftonline.com/milenix-milenix.com/";

        string _authToken;
        System.DateTime _expires;

        string ClientID;
        string ClientSecret;

        private AuthenticationResult authenticationResult;

        public MilenixAuthorizationProvider(string ClientID, string ClientSecret) {
            this.ClientID = ClientID;
            this.ClientSecret = ClientSecret;
        }

        //callback method
        public async Task AuthenticateRequestAsync(System.Net.Http.HttpRequestMessage request)
        {
            // A new token is requested only when none is cached or its expiry has passed;
            // otherwise the cached one is reused for later requests.
            if (string.IsNullOrEmpty(_authToken) || _expires <= System.DateTime.UtcNow)
            {
                AuthenticationContext authContext = new AuthenticationContext(authority, true);
                
                authenticationResult =
                    await authContext.AcquireTokenAsync("https://graph.microsoft.com", new ClientCredential(ClientID, ClientSecret)).ConfigureAwait(false);
                _authToken = authenticationResult.AccessToken;
                _expires = authenticationResult.ExpiresOn.DateTime;
                // Strips a lowercase bearer prefix if the token carries one, so the header set
                // below does not repeat the scheme.
                _authToken = _authToken.Replace("bearer ", "");
            }
            
            request.Headers.Authorization = new AuthenticationHeaderValue("bearer", _authToken);
        }


    }
}
