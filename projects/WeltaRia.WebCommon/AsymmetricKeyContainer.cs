/*
 * Each instance generates a new 2048-bit RSA key pair, keeps its public and private halves as XML
 * key strings, and supplies an engine that encrypts with the public key and decrypts with the
 * private one.
 */
using System.Security.Cryptography;
using WeltaRia.WebCommon.Encryption.Asymmetric;

namespace WeltaRia.WebCommon.Encryption
{
    /// <summary>
    /// A new RSA key pair, and the engine that uses it.
    /// </summary>
    public class AsymmetricKeyContainer
    {
        public PublicKey PublicKey { get; private set; }

        public PrivateKey PrivateKey { get; private set; }

        public AsymmetricEngine Engine { get; private set; }

        public AsymmetricKeyContainer()
        {
            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(2048))
            {
                PublicKey = new PublicKey(rsa.ToXmlString(false));
                // Passing true also exports the private parameters; once the provider is disposed,
                // the pair exists only as these two XML strings.
                PrivateKey = new PrivateKey(rsa.ToXmlString(true));
            }
            Engine = new AsymmetricEngine();
        }
    }
}
