namespace TormeVex.StockUnits
{
    /// <summary>A hash code of a stock unit's configuration, with its method and checksum.</summary>
    public class StockUnitHashCode
    {
        public StockUnitHashMethods HashMethod { get; set; }
        public string HashCode { get; set; }
        public int Checksum { get; set; }
    }
}
