using System;
using System.IO;

namespace TormeVex
{
    /// <summary>
    /// Adds folders, relative to the application's base folder, to the private bin path of the
    /// current application domain, so that Assembly.Load probes them.
    /// </summary>
    public static class PrivateBinPathManager
    {
        private static readonly object m_oLock = new object();

        /// <summary>A folder already on the path, or an empty one, is not added again.</summary>
        public static void AddPrivateBinPath(string sPath)
        {
            if (string.IsNullOrEmpty(sPath))
            {
                return;
            }

            sPath = sPath.Replace('\\', Path.DirectorySeparatorChar);
            lock (m_oLock)
            {
                string sCurrent = AppDomain.CurrentDomain.SetupInformation.PrivateBinPath ?? string.Empty;
                if (Array.IndexOf(sCurrent.Split(';'), sPath) < 0)
                {
#pragma warning disable 618 // AppendPrivatePath is the only way to change the running domain's probing path.
                    AppDomain.CurrentDomain.AppendPrivatePath(sPath);
#pragma warning restore 618
                }
            }
        }
    }
}
