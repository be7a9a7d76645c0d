namespace WeltaRiaEditor
{
    /// <summary>
    /// The blt_Type a BOM lookup table is stored under: 2 an attribute table, 3 to 5 the range tables (the
    /// list of range tables reads blt_Type IN (3,4,5)), as RuleLookupTypes numbers NotSet, Dimension, Attribute.
    /// </summary>
    public enum BOMRuleLookupTypes
    {
        NotSet,
        Dimension,
        Attribute,
        DimensionRange,
        MullLengthRange,
        MullThicknessRange,
        // The attribute (non-dimensional) table under the name the lookup grid builds a BOM value table with
        NonDim = Attribute,
        // The range kinds under the names the script generator and the range lookups form use
        RangeRoutingCode = DimensionRange,
        RangeMullLength = MullLengthRange,
        RangeMullThickness = MullThicknessRange,
        StructureDimensionBased = DimensionRange,
        MullLength = MullLengthRange,
        MullWidth = MullThicknessRange
    }
}
