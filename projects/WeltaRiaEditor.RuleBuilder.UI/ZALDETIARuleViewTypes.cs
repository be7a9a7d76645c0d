/*
 * Numbers the rule view types with explicit values from NotSpecified at zero, so code that stores
 * or casts these integers still matches if members are reordered.
 */
namespace WeltaRiaEditor.RuleBuilder.UI
{
    public enum ZALDETIARuleViewTypes
    {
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
        Steps = 15,
        // The rule builder's, script generator's and editor's members of another version
        AccuratePricing = 16,
        AccessoryPricing = 17,
        BarPricing = 18,
        ExtensibleMullPricing = 19,
        GlassPricing = 20,
        GrillePricing = 21,
        LinealPricing = 22,
        ScreenPricing = 23,
        SubUnitPricing = 24,
        UnitPricing = 25,
        WindowCalc = 26,
        QuickWindowDetails = 27,
        QuickWindowProperties = 28,
        WindowDrawing = 29,
        /// <summary>
        /// PMI_Rules_BOM and EntryDoor_BOM are separate from BOM at 6, and the values run from 0 to
        /// 31 with no gaps.
        /// </summary>
        PMI_Rules_BOM = 30,
        EntryDoor_BOM = 31
    }
}
