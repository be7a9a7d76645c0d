namespace TormeVex
{
    /// <summary>A quote's market segment, as the quote header names it by ID; a new one names none.</summary>
    public class MarketSegment
    {
        public string ID { get; set; }
    }
}
