namespace TormeVex
{
    /// <summary>Which unit of measure a part's price is per; stored as a byte in the parts database.</summary>
    public enum PartUnitOfMeasureSource : byte
    {
        Undefined,
        // The stored byte the track point maintenance's paste writes for "Resell Unit" (1) and "Cut Length Unit" (2).
        ResellUnit,
        CutLengthUnit,
        // The parts configurator's name for cut length pricing.
        PartCutUnitOfMeasure = CutLengthUnit,
        NotSpecified = 3
    }
}
