using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace ZALDETIAShared.Components
{
	/// <summary>
	/// Encrypts the connection strings that the remoting client sends to EldaRix.DbConnect,
	/// which decrypts them: Rijndael with the 16-character key as key and IV, as the tree's
	/// other Encryption classes, in Base64 text.
	/// </summary>
	public static class DataProtection
	{
		private const string Key = "YOUR-16CHAR-KEY!";

		public static string Encrypt(string input)
		{
			byte[] b = Encoding.ASCII.GetBytes(Key);
			using (RijndaelManaged rdel = new RijndaelManaged())
			using (ICryptoTransform t = rdel.CreateEncryptor(b, b))
			{
				byte[] data = Encoding.UTF8.GetBytes(input);
				return Convert.ToBase64String(t.TransformFinalBlock(data, 0, data.Length));
			}
		}

		public static string Decrypt(string input)
		{
			byte[] b = Encoding.ASCII.GetBytes(Key);
			using (RijndaelManaged rdel = new RijndaelManaged())
			using (ICryptoTransform t = rdel.CreateDecryptor(b, b))
			{
				byte[] data = Convert.FromBase64String(input);
				return Encoding.UTF8.GetString(t.TransformFinalBlock(data, 0, data.Length));
			}
		}
	}
}
