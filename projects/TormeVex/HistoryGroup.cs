namespace TormeVex
{
    /// <summary>A group of a history snapshot (General, Pricing...), matched between snapshots by BackendName.</summary>
    public class HistoryGroup
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public HistoryDataCollection HistoryEntries { get; } = new HistoryDataCollection();
    }
}
