using WeltaRia.WebCommon;
using WeltaRia.WebCommon.Encryption.Asymmetric;
using ZALDETIA.FENMEROConnectivityTests.sSecureService;

namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// This is a static helper class to replace Tier3Wrapper as part of removing the token from Tier3Wrapper.
    /// </summary>
    public static class AuthenticationHelper
    {
        /// <summary>
        /// This sends the client public key up to the server and returns the server's public key. This is sent
        /// as a serialized object to/from the server in XML format. the serialized object is a encrypted differently.
        /// </summary>
        /// <param name="secureservices"></param>
        /// <param name="publicClientKey"></param>
        /// <returns></returns>
        public static KeyExchangeOutputParams ExchangeKeysWithServer(SecureServices secureservices, PublicKey publicClientKey)
        {
            //set the public client key needed for asymmetric encryption
            KeyExchangeInputParams inputParams = new KeyExchangeInputParams();
            inputParams.ClientPublicKey = publicClientKey;

            // exchange keys with web service
            string sKeyExchange = secureservices.KeyExchange(inputParams.GetSerialization());
            // A null or empty reply from the service yields null without any parsing.
            if (sKeyExchange != null && sKeyExchange.Length > 0)
            {
                // The reply is parsed from its serialized XML form. Only a ReturnCode of Success
                // returns the parsed parameters.
                KeyExchangeOutputParams keyExchangeOutputParams = new KeyExchangeOutputParams(sKeyExchange);
                if (keyExchangeOutputParams.ReturnCode == ReturnCodes.Success)
                {
                    return keyExchangeOutputParams;
                }
            }
            // Callers must check for null, which covers both an empty reply and a non-success
            // return code.
            return null;
        }
    }
}
