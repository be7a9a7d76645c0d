namespace WeltaRia.WebCommon
{
    /// <summary>
    /// What a BrandedParadigmPlusDatabaseInfo refers to; it travels in XML as its integer value.
    /// </summary>
    public enum BrandedParadigmPlusDatabaseInfoType
    {
        None = 0,
        Template,
        GrilleAppQnA,
        WindowQnA,
        WrappingQnA,
        WindowDimensionBackendNames,
        WindowSetDimensionBackendNames,
        WindowDimensionDisplayName,
        WindowSetDimensionDisplayName,
        MullValues,
        MullAnswers
    }
}
