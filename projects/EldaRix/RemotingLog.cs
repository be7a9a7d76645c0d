using System;
using System.IO;

namespace EldaRix
{
	/// <summary>
	/// The log of the DbConnect remoting endpoint: each line, with its time, is appended to
	/// RemotingLog.txt in the host's base folder.
	/// </summary>
	public static class RemotingLog
	{
		private static readonly object m_pLock = new object();

		public static string FileName
		{
			get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RemotingLog.txt"); }
		}

		public static void WriteFile(string message)
		{
			lock (m_pLock)
				File.AppendAllText(FileName, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + message + Environment.NewLine);
		}
	}
}
