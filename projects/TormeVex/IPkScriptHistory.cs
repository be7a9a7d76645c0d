/*
 * Exposes a PkScriptHistoryList, a method returning a merged list, and a method that adds entries.
 */
namespace TormeVex
{
    public interface IPkScriptHistory
    {
        PkScriptHistoryList ScriptHistory { get; set; }

        PkScriptHistoryList GetMergedScriptHistory();
        void AddHistoryEntry(IPkScriptHistoryEntry entry);
    }
}
