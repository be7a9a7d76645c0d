/*
 * Encrypts and decrypts text with Triple DES, and both directions build their cipher through
 * Create, so decrypting needs the same key and IV that were used to encrypt; the text goes through
 * UTF-8 bytes.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace TormeVex
{
    /// <summary>Triple DES encryption of stored text (a client's card number); the first 8 bytes of the IV given are the cipher's IV.</summary>
    public static class EncryptionTripleDES
    {
        public static byte[] EnCrypt(string text, byte[] key, byte[] iv)
        {
            // Null input gives null rather than an exception.
            if (text == null)
                return null;
            using (TripleDES algorithm = Create(key, iv))
            {
                byte[] plain = Encoding.UTF8.GetBytes(text);
                return algorithm.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length);
            }
        }

        public static string DeCrypt(byte[] data, byte[] key, byte[] iv)
        {
            if (data == null)
                return null;
            using (TripleDES algorithm = Create(key, iv))
            {
                return Encoding.UTF8.GetString(algorithm.CreateDecryptor().TransformFinalBlock(data, 0, data.Length));
            }
        }

        private static TripleDES Create(byte[] key, byte[] iv)
        {
            TripleDES algorithm = TripleDES.Create();
            // The Key setter rejects lengths other than 16 or 24 bytes.
            algorithm.Key = key;
            byte[] blockIV = new byte[8];
            // Copies at most 8 bytes, so a 5-byte IV fills 5 bytes and leaves 3 zero bytes.
            Array.Copy(iv, blockIV, Math.Min(iv.Length, 8));
            algorithm.IV = blockIV;
            return algorithm;
        }
    }
}
