namespace TormeVex
{
    /// <summary>Which unit of measure a part's price is per; stored as a byte in the parts database.</summary>
    public enum PartUnitOfMeasureSource : byte
    {
        Undefined,
        PartCutUnitOfMeasure,
        NotSpecified,
        ResellUnit,
        CutLengthUnit
    }
}
