/*
 * Checks that the stored username and password are accepted by the SecureService web service. It
 * uses the same key exchange, versioning setup and encrypted sign-in as
 * AutoloaderRequired.AuthenticateUser, but reports the outcome instead of keeping a session.
 * RunTest reads the settings, exchanges public keys, and picks the text encoding and sign-in
 * method from the SecureService version. It then maps the result to an error code: accepted gives
 * NoErrors, refused gives ValidUsernameFailure, a failed key exchange gives
 * ConnectToRemoteDatabase, and any exception gives UnableToContactWebService.
 */
using System;
using WeltaRia.WebCommon;
using Encryption = WeltaRia.WebCommon.Encryption;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    /// <summary>
    /// A test that checks to see if the username/password values in the config file are valid on the remote server
    /// </summary>
    public class ValidUser : AConnectivityTest
    {
        /// <summary>
        /// Plain-text credentials from the constructor; they are encrypted with the server's public
        /// key only inside RunTest.
        /// </summary>
        private string m_sFENMEROUsername;
        private string m_sFENMEROPassword;

        public ValidUser(string fenmeroUsername, string fenmeroPassword)
        {
            m_sFENMEROUsername = fenmeroUsername;
            m_sFENMEROPassword = fenmeroPassword;
        }

        public override string Title
        {
            get { return FENMEROConnectivityTestsResources.Strings.ValidateUserTitle; }
        }

        /// <summary>
        /// Tries to authenticate and login with the username and password provided.
        /// </summary>
        /// <returns></returns>
        public override bool RunTest()
        {
            bool bReturnVal = false;
            try
            {
                string sRemoteServer = string.Empty;
                string sSecureService = string.Empty;
                string sFENMEROAuthenticationKey = string.Empty;
                string sResult;

                Guid AuthenticatedUserID = Guid.Empty;
                string AuthenticatedSessionID = string.Empty;
                DateTime ExpirationTime;
                byte[] encryptedSessionKey = null;

                // A missing setting throws into the catch at the end, so it is reported as
                // UnableToContactWebService with the message TryGetAppConfigSetting returned as
                // the result text.
                if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("RemoteServer1", ref sRemoteServer, out sResult))
                {
                    throw new Exception(sResult);
                }

                if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("SecureService", ref sSecureService, out sResult))
                {
                    throw new Exception(sResult);
                }

                if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("WebAuthenticationKey", ref sFENMEROAuthenticationKey, out sResult))
        {
                    throw new Exception(sResult);
        }
                
                TestPerformed = "Call the AuthenticateUserSimple webmethod on SecureService webservices";

                // Initialize Secure service
                ZALDETIA.FENMEROConnectivityTests.sSecureService.SecureServices SecureService = new ZALDETIA.FENMEROConnectivityTests.sSecureService.SecureServices();
                SecureService.Url = sRemoteServer + sSecureService;

                // A new client key pair is made for each run; only its public key is sent to the
                // server.
                Encryption.AsymmetricServerAndClientKeys Keys = new Encryption.AsymmetricServerAndClientKeys(new Encryption.AsymmetricKeyContainer());
                WeltaRia.WebCommon.KeyExchangeOutputParams keyExchangeOutput = AuthenticationHelper.ExchangeKeysWithServer(SecureService, Keys.ClientKeys.PublicKey);

        // A null reply is handled the same as a failed return code.
        if (keyExchangeOutput != null && keyExchangeOutput.ReturnCode == ReturnCodes.KeyExchangeSuccess)
                {
                    // Versioning state is static and shared with the other tests, so it is set up
                    // here only if no earlier test did so. It uses the directory of the assembly
                    // holding AutoloaderRequired, which is the same assembly as this class.
                    if (!ZALDETIA.Versioning.ApplicationVersioning.Initialized)
                    {
                        string sTestAssemblyPath = typeof(AutoloaderRequired).Assembly.Location;
                        string appPath = System.IO.Path.GetDirectoryName(sTestAssemblyPath);
                        ZALDETIA.Versioning.ApplicationVersioning.InitializeLocalVersioning(appPath);

                        ZALDETIA.Versioning.VersioningInitializationInput input = new ZALDETIA.Versioning.VersioningInitializationInput();
                        input.ApplicationVersion = ZALDETIA.Versioning.ApplicationVersioning.ApplicationVersion.ToString();
                        input.ApplicationCustomVersion = ZALDETIA.Versioning.ApplicationVersioning.ApplicationCustomVersion.ToString();

                        string serializedVersioningOutput;
                        SecureService.InitializeVersioning(input.GetSerialization(), out serializedVersioningOutput);

                        ZALDETIA.Versioning.VersioningInitializationOutput output = new ZALDETIA.Versioning.VersioningInitializationOutput();
                        output.LoadSerialization(serializedVersioningOutput);

                        ZALDETIA.Versioning.ApplicationVersioning.InitializeServerVersioning(output);
                    }

                    int? secureServiceVersion = ZALDETIA.RemoteDataAccess.VersioningHelper.GetServiceVersion(ZALDETIA.RemoteDataAccess.ServiceType.SecureService);

                    System.Text.Encoding encoding;

                // For example, version 11 selects code page 1252 and AuthenticateUserSimple2,
                // while version 12 or above, or no version found, selects UTF-8 and
                // AuthenticateUserSimple3. Both checks use the same test, so the encoding and the
                // method stay paired.
                if (secureServiceVersion.HasValue && secureServiceVersion.Value < 12)
                {
                    encoding = Encryption.Data.CODE_PAGE_1252;
                }
                else
                {
                        encoding = System.Text.Encoding.UTF8;
                }

                Keys.ServerPublicKey = keyExchangeOutput.ServerPublicKey;
                    byte[] usernameBytes = Keys.ClientKeys.Engine.Encrypt(new Encryption.Data(m_sFENMEROUsername, encoding), keyExchangeOutput.ServerPublicKey).Bytes;
                    byte[] passwordBytes = Keys.ClientKeys.Engine.Encrypt(new Encryption.Data(m_sFENMEROPassword, encoding), keyExchangeOutput.ServerPublicKey).Bytes;
                    // The authentication key from config is sent the same way as the credentials,
                    // encrypted with the server key in the chosen encoding.
                    byte[] webAuthenticationKeyBytes = Keys.ClientKeys.Engine.Encrypt(new Encryption.Data(sFENMEROAuthenticationKey, encoding), keyExchangeOutput.ServerPublicKey).Bytes;

                    if (secureServiceVersion.HasValue && secureServiceVersion.Value < 12)
                    {
                        bReturnVal = SecureService.AuthenticateUserSimple2(
                                        usernameBytes, passwordBytes, webAuthenticationKeyBytes, keyExchangeOutput.KeyID,
                                        out AuthenticatedUserID, out AuthenticatedSessionID, out ExpirationTime, out encryptedSessionKey);
                    }
                    else
                    {
                        // SecureService.AuthenticateUserSimple now actually returns UTC time for the expiration portion so we use AuthenticateUserSimple3 
                        bReturnVal = SecureService.AuthenticateUserSimple3(
                                        usernameBytes, passwordBytes, webAuthenticationKeyBytes, keyExchangeOutput.KeyID,
                                        out AuthenticatedUserID, out AuthenticatedSessionID, out ExpirationTime, out encryptedSessionKey);
                    }

                    // Both outcomes name the full SecureService URL in the message.
                    if (bReturnVal)
                    {
                        ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.ValidateUserSuccess, sRemoteServer + sSecureService);
                        ErrorCode = (int)FENMEROConnectivityTestErrorCodes.NoErrors;
                    }
                    else
                    {
                        ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.ValidateUserFailure, sRemoteServer + sSecureService);
                        ErrorCode = (int)FENMEROConnectivityTestErrorCodes.ValidUsernameFailure;
            }
        }
        else
        {
                    // Unlike the sign-in outcomes above, this message carries no URL.
                    ResultMessage = FENMEROConnectivityTestsResources.Strings.ExchangeKeysFailure;
                    ErrorCode = (int)FENMEROConnectivityTestErrorCodes.ConnectToRemoteDatabase;
                    bReturnVal = false;
        }
    }
            catch (Exception ex)
            {
                ResultMessage = ex.Message;
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.UnableToContactWebService;
                bReturnVal = false;
            }

            return bReturnVal;
        }
    }
}
