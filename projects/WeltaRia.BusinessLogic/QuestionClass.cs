/*
 * Names the kinds of question the configurator shows; QuestionClassStatic maps some of them to
 * extra-field tables and the rest to Undefined.
 */
namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The kind of a question shown by the configurator.
    /// </summary>
    public enum QuestionClass
    {
        /// <summary>
        /// The default value of a QuestionClass field, which maps to Undefined.
        /// </summary>
        NotSet,
        CommonQuestion,
        WindowQuestion,
        WindowCommonQuestion,
        CommonDimension,
        WindowDimension,
        WindowCommonDimension,
        CommonGrillePatternQuestion,
        WindowGrillePatternQuestion,
        WindowGrilleConnectionPoints,
        WindowAppliedImage,
        LayoutQuestion,
        StackingType,
        CenterStacked,
        ApplyLineDefaults,
        WrappingQuestion,
        RoomComment,
        IsSpecialOrderNotes,
        MyFavorite,
        ProductMatches,
    }
}
