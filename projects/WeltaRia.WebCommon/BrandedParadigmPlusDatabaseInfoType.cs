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

        // The names the dealer integration reads the same lookups by, as it treats each
        // kind: the template's and the display names fill the row's answer (a display name the
        // server lacks drops its row, as a local lookup adds none), the question-and-answer lookups
        // its backend names, the mull answer (an integer ID) its answer's backend name.
        Question = Template,
        QuestionAndAnswer = GrilleAppQnA,
        Prompt = WindowQnA,
        MassPricePrompt = WrappingQnA,
        NotationQuestion = WindowDimensionBackendNames,
        ExactDimension = WindowSetDimensionBackendNames,
        PostAnswerQuestion = WindowDimensionDisplayName,
        PostNoQuestion = WindowSetDimensionDisplayName,
        PostYesQuestion = MullValues,
        MassPriceAdjustment = MullAnswers
    }
}
