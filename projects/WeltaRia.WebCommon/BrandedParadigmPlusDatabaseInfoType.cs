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
        MullAnswers,

        // The names LineItemOptions uses for the same lookups.
        GetTemplateDisplayName = Template,
        LoadQnA_GL = GrilleAppQnA,
        LoadQnA_XQ = WindowQnA,
        LoadQnA_XG = WrappingQnA,
        LoadQnA_SD = WindowDimensionBackendNames,
        LoadQnA_WD = WindowSetDimensionBackendNames,
        GetDimensionDisplayName_UD = WindowDimensionDisplayName,
        GetDimensionDisplayName_WSD = WindowSetDimensionDisplayName,
        LoadMullValueDisplayName = MullValues,
        LoadQnA_MullValue = MullAnswers,

        // The kinds of option row whose backend names the dealer integration (part 155) writes.
        Question = 11,
        QuestionAndAnswer,
        Prompt,
        MassPricePrompt,
        NotationQuestion,
        ExactDimension,
        MassPriceAdjustment,
        PostAnswerQuestion,
        PostNoQuestion,
        PostYesQuestion
    }
}
