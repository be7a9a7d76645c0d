namespace ZALDETIAShared.Components
{
	/// <summary>
	/// Encrypts the connection strings that the remoting client sends to EldaRix.DbConnect,
	/// which decrypts them: TormeVex.Security's Encryption with its default key, in Base64 text.
	/// </summary>
	public static class DataProtection
	{
		public static string Encrypt(string input)
		{
			return new TormeVex.Security.Encryption().Encrypt(input);
		}

		public static string Decrypt(string input)
		{
			return new TormeVex.Security.Encryption().DecryptFromString(input);
		}
	}
}
