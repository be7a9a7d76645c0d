/*
 * Encrypts a string into a file and decrypts it back with Rijndael, using the ASCII bytes of the
 * one Key string as both key and IV, so only a file written by an instance with the same Key reads
 * back. DecryptAndUpdateIP decrypts a config file line by line and, for each attribute of each
 * child of a plain XML file's root, rewrites the quoted value that follows that attribute's name
 * on a line. It then parses the joined lines as XML and can append a config element carrying an
 * attribute that no element of the result has.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;
using System.Xml;
using System.Text.RegularExpressions;

namespace ZALDETIA.AutoloaderLib
{
    public partial class Encryption
    {
        /// <summary>
        /// Its ASCII bytes serve as both key and IV; 16 characters give 16 bytes, which fits a
        /// 128-bit key and the 16-byte IV that the default block size needs.
        /// </summary>
        private string Key;

        /// <summary>
        /// Creates an Instance of class with default key.
        /// </summary>
        public Encryption()
            :this("YOUR-16CHAR-KEY!")
        {

        }

        /// <summary>
        /// Creates an instance of class using passed in key
        /// </summary>
        public Encryption(string sixteenCharKey)
        {
            // Stored as given, with no length check; the length first matters when a transform is
            // created.
            Key = sixteenCharKey;
        }

        #region "Encryption Functions"

        /// <summary>
        /// FileMode.Create truncates an existing file at filedest.
        /// </summary>
        public void Encrypt(string stringToEncrypt, string filedest)
        {
            FileStream fout = new FileStream(filedest, FileMode.Create);
            RijndaelManaged rdel = new RijndaelManaged();
            byte[] b = System.Text.ASCIIEncoding.ASCII.GetBytes(Key);
            CryptoStream encstream = new CryptoStream(fout, rdel.CreateEncryptor(b, b), CryptoStreamMode.Write);
            StreamWriter swEncrypted = new StreamWriter(encstream);

            swEncrypted.Write(stringToEncrypt);
            swEncrypted.Flush();
            // Closing the writer also closes the CryptoStream, which writes the final padded
            // block; without it the file ends short and cannot be decrypted.
            swEncrypted.Close();
            encstream.Close();
        }

        /// <summary>
        /// Reads the whole file; the padding added by Encrypt is stripped, so the result is the
        /// exact string passed to Encrypt.
        /// </summary>
        public string Decrypt(string filesource)
        {
            FileStream fsin = new FileStream(filesource, FileMode.Open, FileAccess.Read);
            RijndaelManaged rdel = new RijndaelManaged();
            byte[] b = System.Text.ASCIIEncoding.ASCII.GetBytes(Key);
            CryptoStream decstream = new CryptoStream(fsin, rdel.CreateDecryptor(b, b), CryptoStreamMode.Read);
            StreamReader srDecrypted = new StreamReader(decstream);
            string strDecrypted = srDecrypted.ReadToEnd();
            srDecrypted.Close();
            decstream.Close();
            return strDecrypted;
        }
        #endregion

        #region ReplaceString
        /// <summary>
        /// Returns the decrypted lines joined with CRLF after the replacements, or the document's
        /// compact XML if an element was appended.
        /// </summary>
        public string DecryptAndUpdateIP(string filesource, string ipfilesource)
        {
            string returnString = "";
            FileStream fsin = new FileStream(filesource, FileMode.Open, FileAccess.Read);
            RijndaelManaged rdel = new RijndaelManaged();
            byte[] b = System.Text.ASCIIEncoding.ASCII.GetBytes(Key);
            CryptoStream decstream = new CryptoStream(fsin, rdel.CreateDecryptor(b, b), CryptoStreamMode.Read);
            StreamReader srDecrypted = new StreamReader(decstream);
            // The finally closes the decryption streams even when either XML parse throws.
            try
            {

            // load client config.xml
            StreamReader sr = new StreamReader(ipfilesource);
            String strXML = sr.ReadToEnd();
            sr.Close();

            XmlDocument xdoc1 = new XmlDocument();
            xdoc1.LoadXml(strXML);

            XmlElement root = xdoc1.DocumentElement;
            string myStream;
            // Peek returns -1 at the end of the decrypted text; each line is trimmed before
            // matching.
            while (srDecrypted.Peek() > -1)
            {
                myStream = srDecrypted.ReadLine().Trim();
                foreach (XmlNode node in root)
                {
                    if (node.Attributes == null)
                    {
                        continue;
                    }
                    for (int i = 0; i < node.Attributes.Count; i++)
                    {
                        string att = node.Attributes[i].Name;
                        string val = node.Attributes[i].Value;

                        // The attribute name is used as a case-insensitive regex pattern, and its
                        // first match in the line gives attIndex.
                        Regex ruleName = new Regex(att, RegexOptions.IgnoreCase);
                        if (ruleName.IsMatch(myStream))
                        {
                            int attIndex = ruleName.Match(myStream).Index;

                            Regex qr = new Regex("\"");
                            MatchCollection qrMatches = qr.Matches(myStream);

                            int indexUp = 0;
                            int indexDown = 0;

                            // indexUp is the first quote after the match and indexDown the next
                            // one; with no quote after the match both stay 0. For `<config
                            // server="old" />` and attribute server, attIndex is 8, quotes sit at
                            // 15 and 19, and the value is Substring(16, 3), "old".
                            for (int i2 = 0; i2 < qrMatches.Count; i2++)
                            {
                                if (qrMatches[i2].Index > attIndex)
                                {
                                    indexUp = qrMatches[i2].Index;
                                    if (i2 >= qrMatches.Count - 1)
                                    {
                                        break;
                                    }
                                    indexDown = qrMatches[i2 + 1].Index;
                                    break;
                                }
                            }

                            Regex wr = new Regex(";");
                            MatchCollection wrMatches = wr.Matches(myStream);

                            int whitespaceIndex = 0;
                            string repString = "";
                            // Only the line's first semicolon is checked: when it lies after the
                            // opening quote, the value ends there, so in `x="a;b"` only "a" is
                            // replaced.
                            if (wrMatches.Count > 0 && wrMatches[0].Index > indexUp)
                            {
                                whitespaceIndex = wrMatches[0].Index;
                                repString = myStream.Substring(indexUp + 1, whitespaceIndex - (indexUp + 1));
                            }
                            else if (indexDown > indexUp)
                            {
                                repString = myStream.Substring(indexUp + 1, indexDown - (indexUp + 1));
                            }

                            // An empty value means no bounds were found and the line is left as it
                            // is.
                            if (repString.Length > 0)
                            {
                                // Replace changes every occurrence of the old value in the line,
                                // and later attributes match against the rewritten line.
                                myStream = myStream.Replace(repString, val);
                            }
                        }
                    }
                }
                returnString = returnString.Length == 0 ? myStream : returnString + "\r\n" + myStream;

            }
            #region ADD NEW CONFIGS
            // The joined lines must form well-formed XML or LoadXml throws.
            XmlDocument fxdoc = new XmlDocument();
            fxdoc.LoadXml(returnString);
            XmlElement froot = fxdoc.DocumentElement;

            bool doubleMatch = false;
            XmlElement fnode = null;
            foreach (XmlNode node in root)
            {
                if (node.Attributes == null)
                {
                    continue;
                }

                for (int i = 0; i < node.Attributes.Count; i++)
                {
                    string att = node.Attributes[i].Name;
                    string val = node.Attributes[i].Value;

                    // Reset per attribute: true only if some element of the result has an
                    // attribute with exactly this name (case-sensitive).
                    doubleMatch = false;
                    foreach (XmlNode fnewnode in froot)
                    {
                        if (fnewnode != null)
                        {
                            if (fnewnode.Attributes != null)
                            {
                                // Stops at the first same-named attribute, and the break below
                                // stops the scan over elements.
                                for (int i2 = 0; i2 < fnewnode.Attributes.Count && !doubleMatch; i2++)
                                {
                                    string att2 = fnewnode.Attributes[i2].Name;
                                    string val2 = fnewnode.Attributes[i2].Value;

                                    if (att2 != att)
                                    {
                                        doubleMatch = false;
                                    }
                                    else
                                    {
                                        doubleMatch = true;
                                    }
                                }
                                if (doubleMatch)
                                {
                                    break;
                                }
                            }
                        }
                    }
                    if (!doubleMatch)
                    {
                        fnode = fxdoc.CreateElement("config");
                        XmlAttribute newAttribute = fxdoc.CreateAttribute(att);
                        newAttribute.Value = val;
                        fnode.Attributes.Append(newAttribute);
                    }

                }
                // Tests the outcome for the node's last attribute only, so an element is appended
                // just when that attribute has no match, and it carries that attribute alone.
                if (!doubleMatch)
                {
                    if (fnode != null)
                    {
                        froot.AppendChild(fnode);
                        // Re-serialised after each append, so the result loses the CRLF line
                        // layout.
                        returnString = fxdoc.InnerXml;
                    }
                }

            }

            #endregion
            }
            finally
            {
            srDecrypted.Close();
            decstream.Close();
            }
            return returnString;
        } //END DecryptAndUpdateIP()
        #endregion
    }
}
