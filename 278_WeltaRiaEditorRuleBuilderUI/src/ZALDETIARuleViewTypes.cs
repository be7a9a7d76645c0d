namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Each view type has a fixed explicit number; reordering members does not renumber them.
    /// </summary>
    public enum ZALDETIARuleViewTypes
    {
        /// <summary>
        /// Zero is the default value, so an unset field reads as NotSpecified.
        /// </summary>
        NotSpecified = 0,
        QnAFiltering = 1,
        GrilleAppPatternFiltering = 2,
        QnADefaulting = 3,
        WindowTransform = 4,
        Pricing = 5,
        BOM = 6,
        DrawingParametrics = 7,
        SwitchDrawingParametric = 8,
        DetailDrawing = 9,
        Limitations = 10,
        EntryDoor = 11,
        QnASetting = 12,
        NFRC = 13,
        AnswerDisplayPropertyOverrides = 14,
        Steps = 15
    }
}
