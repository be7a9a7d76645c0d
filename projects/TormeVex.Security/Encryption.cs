using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace TormeVex.Security
{
    /// <summary>
    /// Reads the encrypted settings and temp-data files (*.enc): Rijndael with the 16-character key
    /// as both key and IV, the same file format as ZALDETIA.AutoloaderLib.Encryption in part 007.
    /// The namespace TormeVex.Security is declared by no part; only the members its callers use are here.
    /// </summary>
    public class Encryption
    {
        private const string Key = "YOUR-16CHAR-KEY!";

        /// <summary>Decrypts the file at filesource and returns its text.</summary>
        public string Decrypt(string filesource)
        {
            byte[] b = Encoding.ASCII.GetBytes(Key);
            using (FileStream fsin = new FileStream(filesource, FileMode.Open, FileAccess.Read))
            using (RijndaelManaged rdel = new RijndaelManaged())
            using (CryptoStream decstream = new CryptoStream(fsin, rdel.CreateDecryptor(b, b), CryptoStreamMode.Read))
            using (StreamReader srDecrypted = new StreamReader(decstream))
            {
                return srDecrypted.ReadToEnd();
            }
        }
    }
}
