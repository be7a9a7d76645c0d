using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The script history entries of a PK.</summary>
    public class PkScriptHistoryList : List<IPkScriptHistoryEntry>
    {
    }
}
