/*
 * Maps a question class to the extra-field table its questions use. Common, window and
 * window-common variants of one kind share a table, except that dimensions split between window
 * set and window.
 */
namespace WeltaRia.BusinessLogic
{
    public static class QuestionClassStatic
    {
        /// <summary>The extra-field table of a question class; Undefined for a class that has none.</summary>
        public static QuestionExtraFieldType TranslateQuestionClassToQuestionExtraFieldType(QuestionClass questionClass)
        {
            switch (questionClass)
            {
                case QuestionClass.CommonQuestion:
                case QuestionClass.WindowQuestion:
                case QuestionClass.WindowCommonQuestion:
                    return QuestionExtraFieldType.Window;
                // A common dimension belongs to the window set, while window and window-common
                // dimensions use the window dimension table.
                case QuestionClass.CommonDimension:
                    return QuestionExtraFieldType.WindowsetDimension;
                case QuestionClass.WindowDimension:
                case QuestionClass.WindowCommonDimension:
                    return QuestionExtraFieldType.WindowDimension;
                case QuestionClass.CommonGrillePatternQuestion:
                case QuestionClass.WindowGrillePatternQuestion:
                    return QuestionExtraFieldType.GrillePatternQuestion;
                case QuestionClass.LayoutQuestion:
                    return QuestionExtraFieldType.WindowsetLayout;
                case QuestionClass.WrappingQuestion:
                    return QuestionExtraFieldType.Wrapping;
                // NotSet and every class not listed above, such as StackingType, RoomComment or
                // ProductMatches, falls here and gets Undefined.
                default:
                    return QuestionExtraFieldType.Undefined;
            }
        }
    }
}
