namespace WeltaRiaEditor
{
    public enum CustomCalculationDimensions
    {
        GlassSizes,
        None,
        NotSet,
        OverallRoughOpening,
        OverallUnit,
        SubUnit,
        Unit,
        UnitSizes,
        WindowGroup,
        WindowGroupSizes,
        WindowSet
    }
}
