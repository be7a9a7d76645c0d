using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace TormeVex.Security
{
    /// <summary>
    /// The encrypted settings and data files (*.enc) and encrypted columns: Rijndael with the
    /// 16-character key as both key and IV, the format of ZALDETIA.AutoloaderLib.Encryption in
    /// part 007 (same default key). The namespace TormeVex.Security is declared by no part; only
    /// the members its callers use are here.
    /// </summary>
    public class Encryption
    {
        private readonly string Key;

        /// <summary>Uses the default key.</summary>
        public Encryption()
            : this("YOUR-16CHAR-KEY!")
        {
        }

        public Encryption(string sixteenCharKey)
        {
            Key = sixteenCharKey;
        }

        private byte[] KeyBytes()
        {
            byte[] b = new byte[16];
            byte[] k = Encoding.ASCII.GetBytes(Key);
            Array.Copy(k, b, Math.Min(k.Length, 16));
            return b;
        }

        /// <summary>Writes the text, encrypted, to filedest.</summary>
        public void Encrypt(string stringToEncrypt, string filedest)
        {
            File.WriteAllBytes(filedest, Transform(true, Encoding.UTF8.GetBytes(stringToEncrypt)));
        }

        /// <summary>The text of an encrypted file.</summary>
        public string Decrypt(string filesource)
        {
            using (StreamReader reader = new StreamReader(new MemoryStream(Transform(false, File.ReadAllBytes(filesource)))))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>The text encrypted, as base64.</summary>
        public string Encrypt(string text)
        {
            return Convert.ToBase64String(Transform(true, Encoding.UTF8.GetBytes(text)));
        }

        /// <summary>The text of a base64 string made by Encrypt(string).</summary>
        public string DecryptFromString(string encrypted)
        {
            return Encoding.UTF8.GetString(Transform(false, Convert.FromBase64String(encrypted)));
        }

        private byte[] Transform(bool encrypt, byte[] data)
        {
            byte[] b = KeyBytes();
            using (RijndaelManaged rdel = new RijndaelManaged())
            using (ICryptoTransform transform = encrypt ? rdel.CreateEncryptor(b, b) : rdel.CreateDecryptor(b, b))
            using (MemoryStream output = new MemoryStream())
            {
                using (CryptoStream stream = new CryptoStream(output, transform, CryptoStreamMode.Write))
                {
                    stream.Write(data, 0, data.Length);
                }
                return output.ToArray();
            }
        }
    }
}
