namespace WeltaRiaEditor
{
    public enum CustomCalculationDimensions
    {
        GlassSizes,
        NotSet,
        OverallRoughOpening,
        OverallUnit,
        SubUnit,
        Unit,
        UnitSizes,
        WindowGroup,
        WindowGroupSizes,
        WindowSet,
        // No calculation dimension: the generator's name of the one a new lookup table or calculation has
        None = NotSet
    }
}
