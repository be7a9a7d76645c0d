using System;
using System.IO;

namespace BaseCampCommon
{
    /// <summary>
    /// The encryption of Base Camp's .enc files: TormeVex.Security's Rijndael format (the 16
    /// character key is both key and IV), the format of ZALDETIA.AutoloaderLib.Encryption.
    /// </summary>
    public class Encryption
    {
        private readonly TormeVex.Security.Encryption Format;

        public Encryption()
        {
            Format = new TormeVex.Security.Encryption();
        }

        public Encryption(string sixteenCharKey)
        {
            Format = new TormeVex.Security.Encryption(sixteenCharKey);
        }

        /// <summary>The text encrypted, as the bytes of an .enc file.</summary>
        public byte[] Encrypt(string stringToEncrypt)
        {
            return Convert.FromBase64String(Format.Encrypt(stringToEncrypt));
        }

        /// <summary>Reads an encrypted XML file; null when the file is missing.</summary>
        internal static System.Xml.XmlElement LoadXml(string FilePath)
        {
            if (!File.Exists(FilePath)) return null;
            System.Xml.XmlDocument oDoc = new System.Xml.XmlDocument();
            oDoc.LoadXml(new Encryption().Format.Decrypt(FilePath));
            return oDoc.DocumentElement;
        }

        internal static void WriteXml(string FilePath, string Xml)
        {
            new Encryption().Format.Encrypt(Xml, FilePath);
        }
    }
}
