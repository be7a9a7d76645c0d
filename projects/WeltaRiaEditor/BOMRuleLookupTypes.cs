namespace WeltaRiaEditor
{
    public enum BOMRuleLookupTypes
    {
        Attribute,
        Dimension,
        DimensionRange,
        MullLength,
        MullLengthRange,
        MullThicknessRange,
        MullWidth,
        NonDim,
        NotSet,
        RangeMullLength,
        RangeMullThickness,
        RangeRoutingCode,
        StructureDimensionBased
    }
}
