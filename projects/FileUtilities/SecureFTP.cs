/*
 * Downloads single files over SFTP: each instance holds one ConnectionInfo built by its
 * constructor, and every DownloadFile call opens a new SftpClient on it, downloads, optionally
 * compares sizes and disconnects. Failures come back as text, not exceptions.
 */
using System;
using System.IO;
using Renci.SshNet;

namespace FileUtilities
{
	/// <summary>
	/// Downloads files over SFTP with SSH.NET, directly or through a proxy.
	/// </summary>
	public class SecureFTP
	{
		public enum ProxyType
		{
			Socks5
		}

		private readonly ConnectionInfo m_oConnectionInfo;

		public SecureFTP(string Host, string User, string Password)
		{
			m_oConnectionInfo = new ConnectionInfo(Host, User, new PasswordAuthenticationMethod(User, Password));
		}

		public SecureFTP(string Host, string User, string Password, ProxyType Proxy, string ProxyHost, string ProxyPort, string ProxyUser, string ProxyPass)
		{
			// The server port is fixed at 22 and the proxy kind at Socks5; a non-numeric ProxyPort
			// throws from Convert.ToInt32 here, outside DownloadFile's catch.
			m_oConnectionInfo = new ConnectionInfo(Host, 22, User, ProxyTypes.Socks5, ProxyHost, Convert.ToInt32(ProxyPort), ProxyUser, ProxyPass,
				new PasswordAuthenticationMethod(User, Password));
		}

		/// <summary>
		/// Returns an empty string when RemoteDirectory/RemoteFile was saved as LocalDirectory/LocalFile
		/// (with VerifyFileSize, only when both sizes match); else the reason it failed.
		/// </summary>
		public string DownloadFile(string RemoteDirectory, string LocalDirectory, string RemoteFile, string LocalFile, bool VerifyFileSize)
		{
			try
			{
				if (!Directory.Exists(LocalDirectory))
					Directory.CreateDirectory(LocalDirectory);
				string sLocalPath = Path.Combine(LocalDirectory, LocalFile);
				using (SftpClient oClient = new SftpClient(m_oConnectionInfo))
				{
					oClient.Connect();
					if (RemoteDirectory != null && RemoteDirectory.Length > 0)
						oClient.ChangeDirectory(RemoteDirectory);
					// The stream is closed before the size check, so FileInfo sees every byte
					// written.
					using (FileStream oStream = File.Create(sLocalPath))
						oClient.DownloadFile(RemoteFile, oStream);
					if (VerifyFileSize)
					{
						long lRemoteSize = oClient.GetAttributes(RemoteFile).Size;
						long lLocalSize = new FileInfo(sLocalPath).Length;
						// A mismatch returns before Disconnect; disposing the client still ends
						// the session, and the local file stays on disk.
						if (lRemoteSize != lLocalSize)
							return "The size of the local file " + sLocalPath + " [" + lLocalSize + "] does not match the size of the file " + RemoteFile + " found on the server [" + lRemoteSize + "]";
					}
					oClient.Disconnect();
				}
				return string.Empty;
			}
			catch (Exception ex)
			{
				return ex.Message;
			}
		}
	}
}
