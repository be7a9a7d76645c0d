/*
 * Checks whether the Autoloader needs to run. It first signs in to the SecureService web service,
 * then calls CheckForUpdates in AutoloaderManager.dll, which is loaded by reflection from the test
 * assembly's directory. RunTest reads the server and service names from the app config and calls
 * AuthenticateUser to get a user ID and session ID. It passes those to CheckForUpdates along with
 * the stored credentials and the session cookie that AuthenticateUser filled in. SplitStringByCaps
 * spaces out the text of the returned value, and the test passes only when that gives "No Update
 * Needed". AuthenticateUser must run first in each RunTest, because it supplies the session and
 * fills the cookie.
 */
using System;
using System.Reflection;
using System.Text;
using WeltaRia.WebCommon;
using Encryption = WeltaRia.WebCommon.Encryption;

namespace ZALDETIA.FENMEROConnectivityTests.Tests
{
    /// <summary>
    /// Run autoloader manager DLL with the config file setting ForceUpdate and with a null delegate
    /// </summary>
    class AutoloaderRequired : AConnectivityTest
    {
        /// <summary>
        /// Credentials given to the constructor; AuthenticateUser encrypts them for sign-in, and
        /// RunTest also hands them to CheckForUpdates unchanged.
        /// </summary>
        private string m_sFENMEROUsername;
        private string m_sFENMEROPassword;
        /// <summary>
        /// Session state shared between the two steps: AuthenticateUser sets its session ID,
        /// decrypted session key and keys, and RunTest passes this same object to CheckForUpdates.
        /// </summary>
        private SessionCookie oSessionCookie;

        public AutoloaderRequired(string fenmeroUsername, string fenmeroPassword)
        {
            m_sFENMEROUsername = fenmeroUsername;
            m_sFENMEROPassword = fenmeroPassword;
            oSessionCookie = new SessionCookie();
        }


        public override string Title
        {
            get { return FENMEROConnectivityTestsResources.Strings.AutoloaderRequiredTitle; }
        }

        public override bool RunTest()
        {
            bool bContinue = false;
            bool bInvalidSessionRetry = false;
            Guid userID;
            string sSessionID;
            string sResult;

            string sTestAssemblyPath = typeof(FENMEROConnectivityTests).Assembly.Location;
            // Directory of the assembly, e.g. "C:\App\Tool.dll" gives "C:\App". AutoloaderManager.dll is
            // loaded from this directory.
            string appPath = System.IO.Path.GetDirectoryName(sTestAssemblyPath);

            //Get config filesettings
            string sRemoteServer = string.Empty;

            // Each missing setting throws with the message TryGetAppConfigSetting returned; these
            // throws sit outside any try in this method, so they leave RunTest to its caller.
            if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("RemoteServer1", ref sRemoteServer, out sResult))
            {
                throw new Exception(sResult);
            }

            string sAutoloaderService = string.Empty;

            if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("AutoloaderService", ref sAutoloaderService, out sResult))
            {
                throw new Exception(sResult);
            }

            string sSecureService = string.Empty;

            if (!FENMEROConnectivityTests.TryGetAppConfigSetting<string>("SecureService", ref sSecureService, out sResult))
            {
                throw new Exception(sResult);
            }

            // A refused sign-in ends the test as ValidUsernameFailure. Any other failure while
            // authenticating, including a missing setting or a failed key exchange, ends it as
            // UnableToContactWebService.
            try
            {
                if (!AuthenticateUser(out userID, out sSessionID))
                {
                    // A refused sign-in names the full SecureService URL and returns before the
                    // DLL is loaded, so CheckForUpdates never runs without a session.
                    ResultMessage = string.Format(FENMEROConnectivityTestsResources.Strings.ValidateUserFailure, sRemoteServer + sSecureService);
                    ErrorCode = (int)FENMEROConnectivityTestErrorCodes.ValidUsernameFailure;
                    return false;
                }
            }
            catch (Exception ex)
            {
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.UnableToContactWebService;
                ResultMessage = ex.Message;
                return false;
            }

            try
            {
                TestPerformed = "Call AutoloaderManager.dll's CheckForUpdates method to determine if Autoloader needs to be run";

                //load the dll into the AppDomain
                Type t = Assembly.LoadFile(System.IO.Path.Combine(appPath, "AutoloaderManager.dll")).GetType("ZALDETIA.AutoloaderMgr.AutoloaderManager");

                // The argument array is matched by position to the parameters of CheckForUpdates,
                // so its order and count (sixteen here) must follow that method's signature. The
                // method is looked up by name at run time, so a renamed or changed method only
                // fails here, as an exception caught below as AutoLoadNotUpdated.
                object objResult = t.InvokeMember("CheckForUpdates",
                BindingFlags.InvokeMethod,
                null, t,
                new object[]
                {
                    null,
                    appPath,
                    sSessionID,
                    sRemoteServer,
                    sAutoloaderService,
                    sSecureService,
                    userID,
                    true,
                    null,
                    false,
                    false,
                    bContinue ,
                    bInvalidSessionRetry,
                    oSessionCookie,
                    m_sFENMEROUsername,
                    m_sFENMEROPassword
                });

                // A null result throws here and is caught as AutoLoadNotUpdated. Example: a result
                // whose text is NoUpdateNeeded becomes "No Update Needed" and gives ErrorCode 0;
                // any other text gives AutoLoadNotUpdated.
                ResultMessage = SplitStringByCaps(objResult.ToString());
                ErrorCode = ResultMessage == "No Update Needed" ? 0 : (int)FENMEROConnectivityTestErrorCodes.AutoLoadNotUpdated;
            }
            catch (Exception ex)
            {
                ErrorCode = (int)FENMEROConnectivityTestErrorCodes.AutoLoadNotUpdated;
                ResultMessage = ex.Message;
            }

            // Success is read back from ErrorCode, so only the "No Update Needed" case returns
            // true.
            return ErrorCode == 0;
        }

        /// <summary>
        /// Takes an enum name and puts spaces into it to make it more readable
        /// </summary>
        /// <param name="enumName"></param>
        /// <returns></returns>
        private string SplitStringByCaps(string enumName)
        {
            // A space goes before an upper-case letter only when the previous character is lower
            // case. prev starts as the null char, which is not lower case, so no leading space is
            // added and an empty input gives an empty string. Example: "NoUpdateNeeded" gives "No
            // Update Needed", while a run of capitals stays joined, so "XMLError" is unchanged and
            // "UpdateXML" gives "Update XML".
            StringBuilder sb = new StringBuilder();
            char prev = new char();

            foreach (char c in enumName)
            {
                if (char.IsLower(prev) && char.IsUpper(c))
                {
                    sb.Append(' ');
                }
                sb.Append(c);
                prev = c;
            }

            return sb.ToString();
        }
        #region PASSWORD ENCRYPTION


        /// <summary>
        /// Authenticates the service client connection with the server to give access to all the other webservices
        /// </summary>
        /// <returns></returns>
        private bool AuthenticateUser(out Guid userID, out string sessionID)
        {
            // Reads its own copies of the server, service and authentication key settings,
            // exchanges public keys with SecureService, then sends the username, password and key
            // encrypted with the server's public key. userID and sessionID are only assigned after
            // a successful key exchange; a failed one throws instead, which RunTest reports as
            // UnableToContactWebService.
            bool bReturnVal = false;
            string sRemoteServer = string.Empty;
            string sSecureService = string.Empty;
            string sFENMEROAuthenticationKey = string.Empty;
            string sResult;

            Guid AuthenticatedUserID = Guid.Empty;
            string AuthenticatedSessionID = string.Empty;
            DateTime ExpirationTime;
            byte[] encryptedSessionKey = null;

            TestPerformed = "Authenticating user to SecureService webservices";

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

            // Initialize Secure service
            ZALDETIA.FENMEROConnectivityTests.sSecureService.SecureServices SecureService = new ZALDETIA.FENMEROConnectivityTests.sSecureService.SecureServices();
            // The URL is plain concatenation, so the two settings must join correctly without any
            // separator added here.
            SecureService.Url = sRemoteServer + sSecureService;

            // A fresh client key pair is made on every call; its public key goes to the server,
            // and its private key later decrypts the session key.
            Encryption.AsymmetricServerAndClientKeys Keys = new Encryption.AsymmetricServerAndClientKeys(new Encryption.AsymmetricKeyContainer());
            WeltaRia.WebCommon.KeyExchangeOutputParams keyExchangeOutput = AuthenticationHelper.ExchangeKeysWithServer(SecureService, Keys.ClientKeys.PublicKey);

            // A null reply, or any return code other than KeyExchangeSuccess, goes to the throw at
            // the end of this method.
            if (keyExchangeOutput != null && keyExchangeOutput.ReturnCode == ReturnCodes.KeyExchangeSuccess)
            {
                // Versioning is static state set up once per process. Local versions come from the
                // test assembly's directory and are sent to InitializeVersioning, and the server's
                // reply completes the setup before the SecureService version is looked up below.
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

                Encoding encoding;

                // The version decides both the text encoding and the sign-in method. For example,
                // version 11 uses code page 1252 and AuthenticateUserSimple2, while version 12,
                // any higher one, or no version at all uses UTF-8 and AuthenticateUserSimple3.
                if (secureServiceVersion.HasValue && secureServiceVersion.Value < 12)
                {
                    encoding = Encryption.Data.CODE_PAGE_1252;
                }
                else
                {
                    encoding = Encoding.UTF8;
                }

                // The server key is kept on Keys because SetKeys below hands Keys to the session
                // cookie.
                Keys.ServerPublicKey = keyExchangeOutput.ServerPublicKey;
                byte[] usernameBytes = Keys.ClientKeys.Engine.Encrypt(new Encryption.Data(m_sFENMEROUsername, encoding), keyExchangeOutput.ServerPublicKey).Bytes;
                byte[] passwordBytes = Keys.ClientKeys.Engine.Encrypt(new Encryption.Data(m_sFENMEROPassword, encoding), keyExchangeOutput.ServerPublicKey).Bytes;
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

                // The outputs are copied even when the server refused the sign-in; RunTest only
                // goes on to use them when the return value is true.
                userID = AuthenticatedUserID;
                sessionID = AuthenticatedSessionID;
                oSessionCookie.SessionID = sessionID;
                // The session key comes back encrypted and is decrypted with this call's client
                // private key before it is stored on the cookie.
                oSessionCookie.EncryptionKey = Keys.ClientKeys.Engine.Decrypt(new Encryption.Data(encryptedSessionKey), Keys.ClientKeys.PrivateKey).Bytes;
                // The clock offset is the server's timestamp minus local UTC time; for example, a
                // server clock 5 seconds ahead gives an offset of plus 5 seconds.
                oSessionCookie.SetKeys(Keys, keyExchangeOutput.ServerTimestamp - DateTime.UtcNow);
        }
            else
            {
                throw new Exception("Error exchanging keys with the server");
            }

            return bReturnVal;
        }
        #endregion
    }
}
