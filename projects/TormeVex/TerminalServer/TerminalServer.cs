using System;

namespace TormeVex.TerminalServer
{
    /// <summary>Whether the program runs in a terminal-server session, and where it is installed.</summary>
    public static class TerminalServer
    {
        /// <summary>Set from a tool's configuration: the program then acts as in a terminal-server session.</summary>
        public static bool ForceTerminalSessionForTesting;

        public static bool IsTerminalSession()
        {
            return ForceTerminalSessionForTesting || System.Windows.Forms.SystemInformation.TerminalServerSession;
        }

        /// <summary>The folder the program runs from, which every session shares.</summary>
        public static string GetTrueBaseDirectory()
        {
            return AppDomain.CurrentDomain.BaseDirectory;
        }
    }
}
