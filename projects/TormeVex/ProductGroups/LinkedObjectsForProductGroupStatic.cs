/*
 * Translates a single-valued linked-object kind from LinkedObjectsForProductGroups into the flag
 * type LinkedObjectsForProductGroupsFlags, and tests whether one flag value is contained in a
 * combined flag value. ConvertToFlags pairs members by name through a switch rather than by
 * casting, so the two enums need not share underlying numbers. Its result has the same type as the
 * first parameter of LinkedObjectFilterTypeIsUsed, so a single kind can be converted and then
 * checked against a combined filter. Both methods are static, keep no state and have no required
 * call order.
 */
namespace TormeVex.ProductGroups
{
    /// <summary>
    /// Holds only static helpers and no fields, so results depend solely on the arguments passed
    /// and concurrent calls cannot interfere with each other.
    /// </summary>
    public class LinkedObjectsForProductGroupStatic
    {

        /// <summary>
        /// Converts <see cref="LinkedObjectsForProductGroups"/> to <see cref="LinkedObjectsForProductGroupsFlags"/>
        /// </summary>
        public static LinkedObjectsForProductGroupsFlags ConvertToFlags(LinkedObjectsForProductGroups Value)
        {
            // Left unassigned on purpose: every case below, including the default, assigns it
            // before the single return, so the compiler's definite-assignment check confirms that
            // no path can reach the return without a value.
            LinkedObjectsForProductGroupsFlags linkedObjectType;

            // The match is by member name, one case per member, so if a member is renamed or added
            // in either enum, this switch must be edited by hand; an unlisted source value never
            // fails loudly and simply falls through to the default and yields None.
            switch (Value)
            {
                // Basic object kinds come first, each mapped to the flag member of the identical
                // name, for example WindowSet in gives the WindowSet flag out.
                case LinkedObjectsForProductGroups.WindowSet:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowSet;
                    break;
                case LinkedObjectsForProductGroups.GrillePattern:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrillePattern;
                    break;
                case LinkedObjectsForProductGroups.GrilleApp:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrilleApp;
                    break;
                // Question and Answer are separate kinds here; the combined QuestionToAnswer kind
                // is mapped further down as its own case, so converting Question does not also
                // produce the QuestionToAnswer flag.
                case LinkedObjectsForProductGroups.Question:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.Question;
                    break;
                case LinkedObjectsForProductGroups.Answer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.Answer;
                    break;
                case LinkedObjectsForProductGroups.Dimension:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.Dimension;
                    break;
                case LinkedObjectsForProductGroups.DimensionAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.DimensionAnswer;
                    break;
                case LinkedObjectsForProductGroups.GrillePatternQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrillePatternQuestion;
                    break;
                case LinkedObjectsForProductGroups.GrillePatternAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrillePatternAnswer;
                    break;
                case LinkedObjectsForProductGroups.GrilleAppQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrilleAppQuestion;
                    break;
                case LinkedObjectsForProductGroups.GrilleAppAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrilleAppAnswer;
                    break;
                case LinkedObjectsForProductGroups.WrappingQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WrappingQuestion;
                    break;
                case LinkedObjectsForProductGroups.WrappingAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WrappingAnswer;
                    break;
                case LinkedObjectsForProductGroups.WindowDimension:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowDimension;
                    break;
                case LinkedObjectsForProductGroups.WindowDimensionAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowDimensionAnswer;
                    break;
                case LinkedObjectsForProductGroups.LayoutQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.LayoutQuestion;
                    break;
                case LinkedObjectsForProductGroups.LayoutAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.LayoutAnswer;
                    break;
                // The WSIDto members spell out chains of links by name; each chain is one enum
                // member and maps to one flag member, so WSIDtoWIDtoQtoA yields only the
                // WSIDtoWIDtoQtoA flag, not the flags of the shorter chains it extends.
                case LinkedObjectsForProductGroups.WSIDtoWID:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWID;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoDim:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoDim;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoDimtoDimAns:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoDimtoDimAns;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoLayoutQ:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoLayoutQ;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoLayoutQtoLayoutA:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoLayoutQtoLayoutA;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoWDim:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoWDim;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoWDimtoWDimA:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoWDimtoWDimA;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoQ:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoQ;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoQtoA:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoQtoA;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoWrapping:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoWrapping;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoWrappingtoWrapQ:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoWrappingtoWrapQ;
                    break;
                // The longest chain names still follow the same one-to-one rule; no case here
                // combines several flag members with a bitwise OR.
                case LinkedObjectsForProductGroups.WSIDtoWIDtoWrappingtoWrapQtoWrapA:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoWrappingtoWrapQtoWrapA;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoGA:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoGA;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoGAtoGAQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoGAtoGAQuestion;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoGAtoGAQuestiontoGAAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoGAtoGAQuestiontoGAAnswer;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoGP:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoGP;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoGPtoGPQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoGPtoGPQuestion;
                    break;
                case LinkedObjectsForProductGroups.WSIDtoWIDtoGPtoGPQuestiontoGPAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDtoWIDtoGPtoGPQuestiontoGPAnswer;
                    break;
                // The Mull cases are spread over two runs of this switch; keeping them all as
                // distinct cases matters, because a missing one would silently return None instead
                // of the matching flag.
                case LinkedObjectsForProductGroups.WSIDToMullH:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDToMullH;
                    break;
                case LinkedObjectsForProductGroups.WSIDToMullV:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDToMullV;
                    break;
                case LinkedObjectsForProductGroups.WSIDToMull:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WSIDToMull;
                    break;

                // TreeNode begins the second run of cases; case order in a C# switch has no effect
                // on the result because each label is a distinct constant and the compiler rejects
                // duplicates.
                case LinkedObjectsForProductGroups.TreeNode:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.TreeNode;
                    break;
                case LinkedObjectsForProductGroups.MullQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullQuestion;
                    break;
                case LinkedObjectsForProductGroups.MullAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullAnswer;
                    break;
                case LinkedObjectsForProductGroups.WindowSetIDToMull:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowSetIDToMull;
                    break;
                case LinkedObjectsForProductGroups.MullOption:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullOption;
                    break;
                case LinkedObjectsForProductGroups.RoomQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.RoomQuestion;
                    break;
                case LinkedObjectsForProductGroups.RoomAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.RoomAnswer;
                    break;
                // QuestionToAnswer and the other ToAnswer members below are kinds of their own,
                // converted one-to-one like the rest; a caller wanting both a question flag and
                // its answer flag must convert each kind and OR the results itself.
                case LinkedObjectsForProductGroups.QuestionToAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.QuestionToAnswer;
                    break;
                case LinkedObjectsForProductGroups.Series:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.Series;
                    break;
                case LinkedObjectsForProductGroups.WrappingQuestionToAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WrappingQuestionToAnswer;
                    break;
                case LinkedObjectsForProductGroups.WindowsetQuestion:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowsetQuestion;
                    break;
                case LinkedObjectsForProductGroups.WindowsetQuestionToAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowsetQuestionToAnswer;
                    break;
                case LinkedObjectsForProductGroups.GrilleAppQuestionToAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrilleAppQuestionToAnswer;
                    break;
                case LinkedObjectsForProductGroups.MullType:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullType;
                    break;
                case LinkedObjectsForProductGroups.MullTypeAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullTypeAnswer;
                    break;
                // The H and V variants of the Mull value and option members are separate cases,
                // each mapped to the flag of the same suffix, so MullValueH never turns into
                // MullValueV or into a flag holding both.
                case LinkedObjectsForProductGroups.MullValueH:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullValueH;
                    break;
                case LinkedObjectsForProductGroups.MullValueAnswerH:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullValueAnswerH;
                    break;
                case LinkedObjectsForProductGroups.MullValueV:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullValueV;
                    break;
                case LinkedObjectsForProductGroups.MullValueAnswerV:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullValueAnswerV;
                    break;
                case LinkedObjectsForProductGroups.MullOptionH:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullOptionH;
                    break;
                case LinkedObjectsForProductGroups.MullOptionAnswerH:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullOptionAnswerH;
                    break;
                case LinkedObjectsForProductGroups.MullOptionV:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullOptionV;
                    break;
                case LinkedObjectsForProductGroups.MullOptionAnswerV:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullOptionAnswerV;
                    break;
                case LinkedObjectsForProductGroups.MullQuestionToAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.MullQuestionToAnswer;
                    break;
                case LinkedObjectsForProductGroups.WindowsetDimension:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowsetDimension;
                    break;
                case LinkedObjectsForProductGroups.WindowsetDimensionAnswer:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.WindowsetDimensionAnswer;
                    break;
                // GrilleType is the last named case; any member added to the source enum after it
                // needs a new case here to get a non-None result.
                case LinkedObjectsForProductGroups.GrilleType:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.GrilleType;
                    break;
                // Catches every value without a case, both a named member missing from the list
                // and an integer cast to the enum that matches no member; such input never throws
                // and always returns None.
                default:
                    linkedObjectType = LinkedObjectsForProductGroupsFlags.None;
                    break;
            }
            // The single exit returns the value chosen above, which is exactly one flag member, or
            // None for input the switch does not cover.
            return linkedObjectType;
        }

        /// <summary>
        /// Checks whether a specific <see cref="LinkedObjectsForProductGroupsFlags"/> is present in a multiple valued <see cref="LinkedObjectsForProductGroupsFlags"/> expression
        /// </summary>
        /// <param name="FilterTypeToCheck"><see cref="LinkedObjectsForProductGroupsFlags"/> to check for</param>
        /// <param name="UsedFilterTypes">Multiple valued expression</param>
        /// <returns>true if <paramref name="FilterTypeToCheck"/> is present in <paramref name="UsedFilterTypes"/> and false otherwise</returns>
        public static bool LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags FilterTypeToCheck, LinkedObjectsForProductGroupsFlags UsedFilterTypes)
        {
            // Masks the combined value with the value being checked and compares the result to the
            // checked value, so the result is true only when every bit of FilterTypeToCheck is set
            // in UsedFilterTypes. Worked example with plain bits: UsedFilterTypes 5 (bits 1 and 4)
            // and check 4 gives 5 & 4 = 4, equal, true; check 2 gives 0, not 2, false; check 6
            // gives 4, not 6, false, since a check with several bits fails if any one is missing.
            // A check value with no bits set makes the AND zero, which equals it, so that case
            // returns true for any UsedFilterTypes.
            return (UsedFilterTypes & FilterTypeToCheck) == FilterTypeToCheck;
        }
    }
}
