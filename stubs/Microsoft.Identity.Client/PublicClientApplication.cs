// Stand-in for the Microsoft Authentication Library's PublicClientApplication, in the early form
// that AlraRix calls (the served package no longer has these members). There is no sign-in service
// here: no account is ever cached, a silent request asks for user interaction, and an interactive
// sign-in fails.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Microsoft.Identity.Client
{
    public class PublicClientApplication
    {
        public PublicClientApplication(string clientId)
        {
            ClientId = clientId;
        }

        private string ClientId { get; }

        public Task<IEnumerable<IAccount>> GetAccountsAsync()
        {
            return Task.FromResult(Enumerable.Empty<IAccount>());
        }

        public Task<AuthenticationResult> AcquireTokenSilentAsync(IEnumerable<string> scopes, IAccount account)
        {
            return Task.FromException<AuthenticationResult>(new MsalUiRequiredException("No account is signed in for client " + ClientId + "."));
        }

        public Task<AuthenticationResult> AcquireTokenAsync(IEnumerable<string> scopes)
        {
            return Task.FromException<AuthenticationResult>(new InvalidOperationException("Interactive sign-in is not available: there is no sign-in service here."));
        }
    }
}
