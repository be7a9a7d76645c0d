/*
 * Hashes data with a salt by appending the salt's bytes after the data's bytes and running the
 * provider chosen at construction over the combined array. Each Calculate call creates a new
 * algorithm instance and disposes it once the digest is computed.
 */
using System.Security.Cryptography;

namespace WeltaRia.WebCommon.Encryption
{
    /// <summary>A hash of data with a salt after it, as passwords are stored.</summary>
    public class Hash
    {
        public enum Provider
        {
            MD5,
            SHA1,
            SHA256,
            Sha512
        }

        private readonly Provider m_eProvider;

        public Hash(Provider provider)
        {
            m_eProvider = provider;
        }

        public Data Calculate(Data data, Data salt)
        {
            // The combined buffer holds the data first, then the salt. For example, 3 data bytes
            // and 2 salt bytes give a 5-byte input with the salt starting at index 3.
            byte[] input = new byte[data.Bytes.Length + salt.Bytes.Length];
            data.Bytes.CopyTo(input, 0);
            salt.Bytes.CopyTo(input, data.Bytes.Length);
            using (HashAlgorithm algorithm = Create())
            {
                return new Data(algorithm.ComputeHash(input));
            }
        }

        private HashAlgorithm Create()
        {
            switch (m_eProvider)
            {
                case Provider.MD5: return MD5.Create();
                case Provider.SHA1: return SHA1.Create();
                case Provider.Sha512: return SHA512.Create();
                // Covers SHA256 and any Provider value not matched above, including out-of-range
                // casts.
                default: return SHA256.Create();
            }
        }
    }
}
