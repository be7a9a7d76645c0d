/*
 * Gets a Microsoft Graph token through MSAL and checks whether given credentials look like an
 * Azure login. AuthenticateAgainstAzure first asks the shared PublicClientApp for a silent token,
 * and falls back to an interactive prompt only when the silent failure asks for user interaction.
 * PublicClientApp is a public mutable field, so replacing it changes the client ID for every later
 * call.
 */
using TormeVex.Security;
using Microsoft.Identity.Client;
using System;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;


namespace AlraRix
{
    public static class AzureLoginHelpers
    {
        //Default client ID, which can be overridden through configuration.

        private static readonly string ClientId = "YOUR_CLIENT_ID";

        /// <summary>
        /// Built when the type initializes, from ClientId; MilenixCustomConfiguration.LoadXML may
        /// swap in a new instance.
        /// </summary>
        public static PublicClientApplication PublicClientApp = new PublicClientApplication(ClientId);

        public static string EncryptString(string toEncrypt)
        {
            var encryption = new Encryption();
            return encryption.Encrypt(toEncrypt);
        }

        public static AuthenticationResult AuthenticateAgainstAzure(out string errorMessage)
        {
            // Get Access Token For Microsoft Graph
            var scopes = new string[] { "user.read" };
            errorMessage = null;
            AuthenticationResult result = null;

            try
            {
                // Task.Run(...).Result blocks, and failures arrive wrapped in an
                // AggregateException, which is why the catch inspects InnerException.
                var accounts = Task.Run(async () => await PublicClientApp.GetAccountsAsync()).Result;
                // With no cached account, FirstOrDefault passes null as the account.
                result = Task.Run(async () => await PublicClientApp.AcquireTokenSilentAsync(scopes, accounts.FirstOrDefault())).Result;
            }
            catch (Exception exception)
            {
                if (exception.InnerException is MsalUiRequiredException)
                {
                    Debug.WriteLine("MsalUiRequiredException: " + exception.Message);
                    try
                    {
                        // If this also fails, result stays null and errorMessage holds the reason.
                        result = Task.Run(async () => await PublicClientApp.AcquireTokenAsync(scopes)).Result;
                    }
                    catch (Exception exception2)
                    {
                        errorMessage = "Error Acquiring Token:" + Environment.NewLine + exception2.Message;
                    }
                }
                else
                {
                    // This message comes from the outer wrapping exception, not the inner one.
                    errorMessage = "Error Acquiring Token Silently:" + Environment.NewLine + exception.Message;
                }
            }

            return result;
        }

        public static bool AppearsToBeAzureLogin(string userName, string password)
        {
            // Both must hold: userName must be a valid email, and password must equal
            // EncryptString(userName) exactly.
            return IsEmail(userName) && EncryptString(userName) == password; 
        }

        public static bool IsEmail(string email)
        {
            return new EmailAddressAttribute().IsValid(email);

        }
    }
}
