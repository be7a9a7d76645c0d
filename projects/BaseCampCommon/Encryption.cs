using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace BaseCampCommon
{
    /// <summary>
    /// The encryption of Base Camp's .enc files: the same Rijndael format (the 16 character key is both key
    /// and IV) as ZALDETIA.AutoloaderLib.Encryption, held in memory instead of in a file.
    /// </summary>
    public class Encryption
    {
        private string Key;

        public Encryption()
            : this("YOUR-16CHAR-KEY!")
        {
        }

        public Encryption(string sixteenCharKey)
        {
            Key = sixteenCharKey;
        }

        public byte[] Encrypt(string stringToEncrypt)
        {
            MemoryStream fout = new MemoryStream();
            RijndaelManaged rdel = new RijndaelManaged();
            byte[] b = Encoding.ASCII.GetBytes(Key);
            CryptoStream encstream = new CryptoStream(fout, rdel.CreateEncryptor(b, b), CryptoStreamMode.Write);
            StreamWriter swEncrypted = new StreamWriter(encstream);
            swEncrypted.Write(stringToEncrypt);
            swEncrypted.Flush();
            swEncrypted.Close();
            return fout.ToArray();
        }

        public string Decrypt(byte[] bytesToDecrypt)
        {
            RijndaelManaged rdel = new RijndaelManaged();
            byte[] b = Encoding.ASCII.GetBytes(Key);
            CryptoStream decstream = new CryptoStream(new MemoryStream(bytesToDecrypt), rdel.CreateDecryptor(b, b), CryptoStreamMode.Read);
            StreamReader srDecrypted = new StreamReader(decstream);
            string strDecrypted = srDecrypted.ReadToEnd();
            srDecrypted.Close();
            return strDecrypted;
        }

        /// <summary>Reads an encrypted XML file; null when the file is missing.</summary>
        internal static System.Xml.XmlElement LoadXml(string FilePath)
        {
            if (!File.Exists(FilePath)) return null;
            System.Xml.XmlDocument oDoc = new System.Xml.XmlDocument();
            oDoc.LoadXml(new Encryption().Decrypt(File.ReadAllBytes(FilePath)));
            return oDoc.DocumentElement;
        }

        internal static void WriteXml(string FilePath, string Xml)
        {
            File.WriteAllBytes(FilePath, new Encryption().Encrypt(Xml));
        }
    }
}
