using System;

namespace TormeVex
{
    /// <summary>The databases that terminal-server sessions share from the shared application folder.</summary>
    [Flags]
    public enum SharedDatabasesForTerminalServices
    {
        None = 0,
        PK = 1,
        OperatingFolder = 2
    }
}
