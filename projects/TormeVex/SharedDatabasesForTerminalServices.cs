using System;

namespace TormeVex
{
    /// <summary>The databases that terminal-server sessions share from the shared application folder.</summary>
    [Flags]
    public enum SharedDatabasesForTerminalServices
    {
        None = 0,
        PK = 1,
        OperatingFolder = 2,
        Reporting = 4,
        ParadigmPlusParts = 8,
        Inventory = 16,
        Catalog = 32,
        CertifiedModCodes = 64,
        SQLToAccessDB = 128,
        NFRCGroups = 256,
        USE = PK,
    }
}
