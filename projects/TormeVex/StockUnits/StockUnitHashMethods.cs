namespace TormeVex.StockUnits
{
    /// <summary>The hashing method of a stock unit hash code, stored as a byte (StockUnitHashes.HashingMethod).</summary>
    public enum StockUnitHashMethods : byte
    {
        Full,
        ExactUnitConfiguration,

        Instance,
        Composite,
        PKSets,
        NonColorMonotonicFingerprint,
        SimpleMonotonicFingerprint,
        ProductKnowledgeSets = PKSets,
    }
}
