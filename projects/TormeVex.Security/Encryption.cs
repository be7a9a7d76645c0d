using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace TormeVex.Security
{
    /// <summary>
    /// The encrypted settings and data files (*.enc) and encrypted columns: Rijndael with the
    /// 16-character key as both key and IV, the format of ZALDETIA.AutoloaderLib.Encryption
    /// (same default key). The namespace TormeVex.Security is declared by no part; only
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

        /// <summary>
        /// The settings of config files: every attribute of every element, by its name, read with
        /// an XmlTextReader from the encrypted files (decrypted) and then from the plain ones, so a
        /// plain (IP) file overrides what an encrypted one sets, and a later file an earlier one.
        /// The attributes of elements named Global go to globalSettings instead.
        /// </summary>
        public void DecryptAndUpdateIPWithXmlTextReader(System.Collections.Generic.List<FileInfo> unencryptedFiles, System.Collections.Generic.List<FileInfo> encryptedFiles,
            out System.Collections.Generic.Dictionary<string, string> settings, out System.Collections.Generic.Dictionary<string, string> globalSettings)
        {
            settings = new System.Collections.Generic.Dictionary<string, string>();
            globalSettings = new System.Collections.Generic.Dictionary<string, string>();
            foreach (FileInfo file in encryptedFiles)
            {
                ReadSettings(Decrypt(file.FullName), settings, globalSettings);
            }
            foreach (FileInfo file in unencryptedFiles)
            {
                ReadSettings(File.ReadAllText(file.FullName), settings, globalSettings);
            }
        }

        /// <summary>
        /// The config files named prefix + ... + extension (pktools.config.enc, pktools2.config.enc,
        /// pktoolsIP.config...), shortest name first, then by name, so an override comes after its base.
        /// </summary>
        public static System.Collections.Generic.List<FileInfo> GetOrderedConfigFiles(FileInfo[] files, string prefix, string extension)
        {
            return GetOrderedConfigFiles(files, prefix, extension, false);
        }

        /// <summary>
        /// As above; when localized is true, files named for a culture (prefix.culture + extension,
        /// e.g. pktools.fr-CA.config.enc) are taken too, after the plain ones.
        /// </summary>
        public static System.Collections.Generic.List<FileInfo> GetOrderedConfigFiles(FileInfo[] files, string prefix, string extension, bool localized)
        {
            System.Collections.Generic.List<FileInfo> result = new System.Collections.Generic.List<FileInfo>();
            foreach (FileInfo file in files)
            {
                string name = file.Name;
                if (name.Length < prefix.Length + extension.Length
                    || !name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)
                    || !name.EndsWith(extension, StringComparison.OrdinalIgnoreCase))
                    continue;
                string middle = name.Substring(prefix.Length, name.Length - prefix.Length - extension.Length);
                if (middle.Length > 0 && !char.IsDigit(middle[0]) && !(localized && middle[0] == '.'))
                    continue;
                result.Add(file);
            }
            result.Sort((a, b) => a.Name.Length != b.Name.Length ? a.Name.Length.CompareTo(b.Name.Length)
                : string.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase));
            return result;
        }

        /// <summary>The text of the encrypted files merged, as DecryptAndUpdateIP with no plain files.</summary>
        public string Decrypt(System.Collections.Generic.List<FileInfo> encryptedFiles)
        {
            return DecryptAndUpdateIP(encryptedFiles, new System.Collections.Generic.List<FileInfo>());
        }

        /// <summary>
        /// One config XML: the first encrypted file (decrypted), then each later encrypted file and
        /// each plain (IP) file in order, whose elements' attributes replace the attributes of that
        /// name in the config, or are added as a config element where none has it. With no
        /// encrypted file the config starts empty.
        /// </summary>
        public string DecryptAndUpdateIP(System.Collections.Generic.List<FileInfo> encryptedFiles, System.Collections.Generic.List<FileInfo> ipFiles)
        {
            System.Xml.XmlDocument config = new System.Xml.XmlDocument();
            config.LoadXml(encryptedFiles.Count > 0 ? Decrypt(encryptedFiles[0].FullName) : "<config />");
            System.Collections.Generic.List<string> overrides = new System.Collections.Generic.List<string>();
            for (int i = 1; i < encryptedFiles.Count; i++)
                overrides.Add(Decrypt(encryptedFiles[i].FullName));
            foreach (FileInfo file in ipFiles)
                overrides.Add(File.ReadAllText(file.FullName));
            foreach (string xml in overrides)
            {
                System.Xml.XmlDocument ip = new System.Xml.XmlDocument();
                ip.LoadXml(xml);
                foreach (System.Xml.XmlNode node in ip.DocumentElement.ChildNodes)
                {
                    if (node.Attributes == null)
                        continue;
                    foreach (System.Xml.XmlAttribute attribute in node.Attributes)
                    {
                        bool found = false;
                        foreach (System.Xml.XmlNode target in config.DocumentElement.ChildNodes)
                        {
                            System.Xml.XmlAttribute existing = target.Attributes == null ? null : target.Attributes[attribute.Name];
                            if (existing != null)
                            {
                                existing.Value = attribute.Value;
                                found = true;
                            }
                        }
                        if (!found)
                        {
                            System.Xml.XmlElement added = config.CreateElement("config");
                            added.SetAttribute(attribute.Name, attribute.Value);
                            config.DocumentElement.AppendChild(added);
                        }
                    }
                }
            }
            return config.OuterXml;
        }

        /// <summary>The encrypted file with the plain (IP) file's settings merged over it, when that file exists.</summary>
        public string DecryptAndUpdateIP(string filesource, string ipfilesource)
        {
            System.Collections.Generic.List<FileInfo> ipFiles = new System.Collections.Generic.List<FileInfo>();
            // Callers build Windows paths; this machine's separator is put in before the files are looked up.
            filesource = filesource.Replace('\\', Path.DirectorySeparatorChar);
            if (!string.IsNullOrEmpty(ipfilesource))
                ipfilesource = ipfilesource.Replace('\\', Path.DirectorySeparatorChar);
            if (!string.IsNullOrEmpty(ipfilesource) && File.Exists(ipfilesource))
                ipFiles.Add(new FileInfo(ipfilesource));
            return DecryptAndUpdateIP(new System.Collections.Generic.List<FileInfo> { new FileInfo(filesource) }, ipFiles);
        }

        private static void ReadSettings(string xml, System.Collections.Generic.Dictionary<string, string> settings, System.Collections.Generic.Dictionary<string, string> globalSettings)
        {
            using (System.Xml.XmlTextReader reader = new System.Xml.XmlTextReader(new StringReader(xml)))
            {
                while (reader.Read())
                {
                    if (reader.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        System.Collections.Generic.Dictionary<string, string> target = reader.Name == "Global" ? globalSettings : settings;
                        while (reader.MoveToNextAttribute())
                        {
                            target[reader.Name] = reader.Value;
                        }
                    }
                }
            }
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
