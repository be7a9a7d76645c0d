using WeltaRia.WebCommon.Encryption.Asymmetric;

namespace WeltaRia.WebCommon.Encryption
{
    /// <summary>
    /// The client's key pair and, once keys are exchanged, the server's public key.
    /// </summary>
    public class AsymmetricServerAndClientKeys
    {
        public AsymmetricKeyContainer ClientKeys { get; private set; }

        public PublicKey ServerPublicKey { get; set; }

        public AsymmetricServerAndClientKeys(AsymmetricKeyContainer clientKeys)
        {
            ClientKeys = clientKeys;
        }
    }
}
