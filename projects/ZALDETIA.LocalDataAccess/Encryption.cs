using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace TormeVex.Security
{
    /// <summary>
    /// Rijndael with the key's first 16 bytes as both key and IV (as ZALDETIA.AutoloaderLib.Encryption
    /// in part 007 does for files), so equal texts encrypt alike and encrypted columns can be searched.
    /// </summary>
    public class Encryption
    {
        private readonly byte[] key;

        public Encryption(string key)
        {
            this.key = new byte[16];
            byte[] bytes = Encoding.UTF8.GetBytes(key);
            Array.Copy(bytes, this.key, Math.Min(bytes.Length, 16));
        }

        private static byte[] Transform(ICryptoTransform transform, byte[] data)
        {
            using (transform)
            using (MemoryStream output = new MemoryStream())
            {
                using (CryptoStream stream = new CryptoStream(output, transform, CryptoStreamMode.Write))
                {
                    stream.Write(data, 0, data.Length);
                }
                return output.ToArray();
            }
        }

        /// <summary>The text encrypted, as base64.</summary>
        public string Encrypt(string text)
        {
            using (RijndaelManaged rijndael = new RijndaelManaged())
            {
                return Convert.ToBase64String(Transform(rijndael.CreateEncryptor(key, key), Encoding.UTF8.GetBytes(text)));
            }
        }

        /// <summary>The text of a base64 string made by Encrypt.</summary>
        public string DecryptFromString(string encrypted)
        {
            using (RijndaelManaged rijndael = new RijndaelManaged())
            {
                return Encoding.UTF8.GetString(Transform(rijndael.CreateDecryptor(key, key), Convert.FromBase64String(encrypted)));
            }
        }

        /// <summary>The text of an encrypted file.</summary>
        public string Decrypt(string filesource)
        {
            using (RijndaelManaged rijndael = new RijndaelManaged())
            {
                return Encoding.UTF8.GetString(Transform(rijndael.CreateDecryptor(key, key), File.ReadAllBytes(filesource)));
            }
        }
    }
}
