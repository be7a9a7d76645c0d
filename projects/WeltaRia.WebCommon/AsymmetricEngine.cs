using System.Security.Cryptography;

namespace WeltaRia.WebCommon.Encryption.Asymmetric
{
    /// <summary>
    /// RSA (OAEP padding): encrypts with a public key, decrypts with the matching private key.
    /// </summary>
    public class AsymmetricEngine
    {
        public Data Encrypt(Data data, PublicKey key)
        {
            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
            {
                rsa.FromXmlString(key.Xml);
                return new Data(rsa.Encrypt(data.Bytes, true));
            }
        }

        public Data Decrypt(Data data, PrivateKey key)
        {
            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
            {
                rsa.FromXmlString(key.Xml);
                return new Data(rsa.Decrypt(data.Bytes, true));
            }
        }
    }
}
