namespace TormeVex.StockUnits
{
    /// <summary>
    /// Status of a stock unit or of its client override, stored as a byte (tinyint); to users, 0
    /// appears as inactive and 1 is active.
    /// </summary>
    public enum StockUnitStatuses : byte
    {
        InActive = 0,
        Active = 1
    }
}
