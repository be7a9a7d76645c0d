using System;
using System.IO;
using System.Security.Cryptography;

namespace WeltaRia.WebCommon.Encryption
{
    /// <summary>
    /// Symmetric encryption of streams with a shared key (the remoting channel's per-session key).
    /// The key is fitted to the algorithm's key size (cut, or padded with zeros); with the default
    /// initialization vector both ends need only the key.
    /// </summary>
    public class Symmetric
    {
        public enum Provider
        {
            DES,
            RC2,
            Rijndael,
            TripleDES
        }

        private readonly Provider m_eProvider;
        private readonly bool m_bUseDefaultInitializationVector;

        public Symmetric(Provider provider, bool useDefaultInitializationVector)
        {
            m_eProvider = provider;
            m_bUseDefaultInitializationVector = useDefaultInitializationVector;
        }

        /// <summary>The stream's data (from its start when startAtBeginning) encrypted, in a new stream at position 0.</summary>
        public Stream Encrypt(Stream input, Data key, bool startAtBeginning)
        {
            using (SymmetricAlgorithm algorithm = Create(key))
            {
                byte[] plain = ReadAll(input, startAtBeginning);
                byte[] cipher = algorithm.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length);
                if (m_bUseDefaultInitializationVector)
                    return new MemoryStream(cipher);
                MemoryStream output = new MemoryStream();
                output.Write(algorithm.IV, 0, algorithm.IV.Length);
                output.Write(cipher, 0, cipher.Length);
                output.Position = 0;
                return output;
            }
        }

        /// <summary>The stream's data (from its start when startAtBeginning) decrypted, in a new stream at position 0.</summary>
        public Stream Decrypt(Stream input, Data key, bool startAtBeginning)
        {
            using (SymmetricAlgorithm algorithm = Create(key))
            {
                byte[] data = ReadAll(input, startAtBeginning);
                int offset = 0;
                if (!m_bUseDefaultInitializationVector)
                {
                    byte[] iv = new byte[algorithm.BlockSize / 8];
                    Array.Copy(data, iv, iv.Length);
                    algorithm.IV = iv;
                    offset = iv.Length;
                }
                return new MemoryStream(algorithm.CreateDecryptor().TransformFinalBlock(data, offset, data.Length - offset));
            }
        }

        private SymmetricAlgorithm Create(Data key)
        {
            SymmetricAlgorithm algorithm;
            switch (m_eProvider)
            {
                case Provider.DES: algorithm = DES.Create(); break;
                case Provider.RC2: algorithm = RC2.Create(); break;
                case Provider.TripleDES: algorithm = TripleDES.Create(); break;
                default: algorithm = Rijndael.Create(); break;
            }
            byte[] fitted = new byte[algorithm.LegalKeySizes[0].MaxSize / 8];
            Array.Copy(key.Bytes, fitted, Math.Min(key.Bytes.Length, fitted.Length));
            algorithm.Key = fitted;
            if (m_bUseDefaultInitializationVector)
                algorithm.IV = new byte[algorithm.BlockSize / 8];
            else
                algorithm.GenerateIV();
            return algorithm;
        }

        private static byte[] ReadAll(Stream input, bool startAtBeginning)
        {
            if (startAtBeginning && input.CanSeek)
                input.Position = 0;
            using (MemoryStream buffer = new MemoryStream())
            {
                input.CopyTo(buffer);
                return buffer.ToArray();
            }
        }
    }
}
