using System;
using System.Reflection;
using System.Xml;
using System.IO;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// Reads the contact settings from the encrypted configuration file
	/// that lies beside this assembly.
	/// </summary>
	internal class ErrorConfig
	{
		private string m_sVersionInfoFile;
		private string m_sContactEmail;
		private string m_sContactWebPage;
		private string m_sContactPhone;
		private string m_sContactFax;

		/// <summary>
		/// Empty defaults keep every property and HaveContactInfo free of null when the file is
		/// absent or cannot be decrypted.
		/// </summary>
		public ErrorConfig()
		{
			m_sContactEmail = "";
			m_sContactFax = "";
			m_sContactPhone = "";
			m_sContactWebPage = "";
			m_sVersionInfoFile = "FENMERO_App.ver";
			Initialize();
		}

		private void Initialize()
		{
			string sXML = null;
			// The file is looked up beside this assembly, not in the working directory.
			string sConfigFile = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ErrorHandler.config.enc");
			try
			{
				if(File.Exists(sConfigFile))
				{
					sXML = new Encryption().Decrypt(sConfigFile);
				}
			}
			catch
			{
			}
			// Decryption errors were swallowed above. A decrypted text that is not well-formed XML
			// still throws from LoadXml, out of the constructor.
			if(sXML != null)
			{
				XmlDocument myXmlDocument = new XmlDocument();
				myXmlDocument.LoadXml(sXML);
				ProcessTree(myXmlDocument.DocumentElement);
			}
		}

		/// <summary>
		/// Depth-first, in document order. Every element at any depth is read, so a later attribute
		/// with the same name overwrites an earlier value.
		/// </summary>
		private void ProcessTree(XmlNode node)
		{
			if(node != null)
			{
				ProcessNode(node);
			}
			if(node.HasChildNodes)
			{
				for(XmlNode child = node.FirstChild; child != null; child = child.NextSibling)
				{
					ProcessTree(child);
				}
			}
		}

		private void ProcessNode(XmlNode node)
		{
			if(XmlNodeType.Element == node.NodeType)
			{
				foreach(XmlNode attribute in node.Attributes)
				{
					switch(attribute.Name)
					{
						case "ContactEmail":
							m_sContactEmail = attribute.Value;
							break;
						case "ContactWebPage":
							m_sContactWebPage = attribute.Value;
							break;
						case "ContactPhone":
							m_sContactPhone = attribute.Value;
							break;
						case "ContactFax":
							m_sContactFax = attribute.Value;
							break;
					}
				}
			}
		}

		public string VersionInfoFile
		{
			get{return m_sVersionInfoFile;}
		}

		public string ContactEmail
		{
			get{return m_sContactEmail;}
		}

		public string ContactWebPage
		{
			get{return m_sContactWebPage;}
		}

		public string ContactPhone
		{
			get{return m_sContactPhone;}
		}

		public string ContactFax
		{
			get{return m_sContactFax;}
		}

		/// <summary>
		/// Values made only of whitespace count as absent.
		/// </summary>
		public bool HaveContactInfo
		{
			get
			{
				bool bHaveInfo = false;
				if(ContactEmail.Trim().Length > 0 || ContactFax.Trim().Length > 0 || ContactPhone.Trim().Length > 0 || ContactWebPage.Trim().Length > 0)
				{
					bHaveInfo = true;
				}
				return bHaveInfo;
			}
		}
	}

	/// <summary>
	/// Helper class used with decrypting files.
	/// Use the file extension *.enc for encrypted files.
	/// </summary>
	internal class Encryption
	{
		private string Key;
		/// <summary>
		/// Constructor with no parameter
		/// </summary>
		public Encryption() : this("PLACEHOLDER_KEY1")
		{}
		private string Old_Key ="PLACEHOLDER_KEY0";
		/// <summary>
		/// Sets key for encryption with sixteen char in length.
		/// </summary>
		/// <param name="sixteenCharKey">sixteen char key for private member</param>
		public Encryption(string sixteenCharKey)
		{
			Key=sixteenCharKey;
		}
		
		/// <summary>
		/// Decrypts a file with the current key, falling back to the old key.
		/// </summary>
		/// <param name="filesource">FullPath with FileName for source Decrypt</param>
		/// <remarks>
		/// FileName don't need to end with .enc, all files encrypted w/ this class
		/// will be in *.enc
		/// </remarks>
		/// <returns>Return Decrypted string</returns>
		public string Decrypt(string filesource)
		{
			try
			{
				return Decrypt(filesource,false);
			}
			catch
			{
				return Decrypt(filesource,true);
			}
		}

		private string Decrypt(string filesource,bool UseOldKey)
		{
			FileStream InFile = new FileStream(filesource, System.IO.FileMode.Open, System.IO.FileAccess.Read);
			System.Security.Cryptography.RijndaelManaged raDecrypted = new System.Security.Cryptography.RijndaelManaged();
			byte[] key;
			if(UseOldKey)
			{
				// The same bytes serve as both key and IV. With the default 128-bit block the key
				// string must therefore encode to exactly 16 bytes, e.g. 16 ASCII characters give
				// 16 UTF-8 bytes. Any other length makes CreateDecryptor throw.
				key  = System.Text.Encoding.UTF8.GetBytes(Old_Key);
			}
			else
			{
				key  = System.Text.Encoding.UTF8.GetBytes(Key);
			}
			
			//Specify a symmetric key. 
			System.Security.Cryptography.CryptoStream encStream = new System.Security.Cryptography.CryptoStream(InFile, raDecrypted.CreateDecryptor(key, key), System.Security.Cryptography.CryptoStreamMode.Read);
			System.IO.StreamReader sr = new System.IO.StreamReader(encStream);
			string result;
			try
			{
				result = sr.ReadToEnd();
			}
			catch
			{
				throw;
			}
			finally
			{
				InFile.Close();
				encStream.Close ();
				sr.Close ();
			}
			// The StreamReader turns bytes that are not valid UTF-8 into U+FFFD. Seeing it means
			// the key was wrong even though padding passed. Throwing here makes the public Decrypt
			// retry with the old key.
			string replacementChar = char.ConvertFromUtf32(65533);
			if(result.Contains(replacementChar))
			{
				throw new System.Exception("Invalid characters were found.");
			}
			return result;
		}
	}
}
