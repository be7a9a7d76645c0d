/*
 * Models a set of product group link kinds as an immutable value of three ulong words, with one
 * named static field per kind. Each new kind gets its bit from Bit, which turns a declaration
 * index into a word and a shift; other fields copy an earlier field and so share its bit. Sets are
 * combined and tested with the | and & operators, which work word by word and return a new value,
 * and are compared by ==, Equals and GetHashCode over all three words. A long converts to a set
 * that can hold only the first 64 kinds.
 */
using System;

namespace TormeVex.ProductGroups
{
    /// <summary>
    /// A set of LinkedObjectsForProductGroups kinds, one bit each. There are more kinds than the
    /// 64 bits an enum can hold, so the set is three 64-bit words with the | and &amp; of a flags
    /// enum.
    /// </summary>
    [Serializable]
    public struct LinkedObjectsForProductGroupsFlags : IEquatable<LinkedObjectsForProductGroupsFlags>
    {
        /// <summary>
        /// Kinds 0 to 63: bit n of this word is kind n.
        /// </summary>
        private readonly ulong m_uLow;
        /// <summary>
        /// Kinds 64 to 127: bit n of this word is kind 64 + n, so GrilleType (64) is its bit 0.
        /// </summary>
        private readonly ulong m_uHigh;
        /// <summary>
        /// Kinds 128 to 191: bit n of this word is kind 128 + n; the named kinds reach only 132,
        /// bit 4.
        /// </summary>
        private readonly ulong m_uTop;

        /// <summary>
        /// Top defaults to 0, so the two-argument calls in Bit, None and the long conversion build
        /// sets with no kind above 127.
        /// </summary>
        private LinkedObjectsForProductGroupsFlags(ulong Low, ulong High, ulong Top = 0)
        {
            m_uLow = Low;
            m_uHigh = High;
            m_uTop = Top;
        }

        /// <summary>
        /// Picks the word by range and shifts within it: Bit(5) sets bit 5 of the low word, Bit(70)
        /// bit 6 of the high word, Bit(130) bit 2 of the top word. Index must be 0 to 191: C# uses
        /// only the low six bits of a ulong shift count, so Bit(192) would shift the top word by
        /// 64, taken as 0, and give the same set as Bit(128).
        /// </summary>
        private static LinkedObjectsForProductGroupsFlags Bit(int Index)
        {
            return Index < 64 ? new LinkedObjectsForProductGroupsFlags(1UL << Index, 0)
                : Index < 128 ? new LinkedObjectsForProductGroupsFlags(0, 1UL << (Index - 64))
                : new LinkedObjectsForProductGroupsFlags(0, 0, 1UL << (Index - 128));
        }

        /// <summary>
        /// The empty set, all three words zero; (set &amp; kind) == None tells that set lacks kind,
        /// and default(LinkedObjectsForProductGroupsFlags) equals it.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags None = new LinkedObjectsForProductGroupsFlags(0, 0);
        /// <summary>
        /// From here on, each field's Bit index equals its position in this list counting WindowSet
        /// as 0, aliases included; an alias takes a position but sets no bit of its own, so indexes
        /// 65, 111 to 114 and 119 to 121 have no field.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags WindowSet = Bit(0);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePattern = Bit(1);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleApp = Bit(2);
        public static readonly LinkedObjectsForProductGroupsFlags Question = Bit(3);
        public static readonly LinkedObjectsForProductGroupsFlags Answer = Bit(4);
        public static readonly LinkedObjectsForProductGroupsFlags Dimension = Bit(5);
        public static readonly LinkedObjectsForProductGroupsFlags DimensionAnswer = Bit(6);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePatternQuestion = Bit(7);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePatternAnswer = Bit(8);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleAppQuestion = Bit(9);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleAppAnswer = Bit(10);
        public static readonly LinkedObjectsForProductGroupsFlags WrappingQuestion = Bit(11);
        public static readonly LinkedObjectsForProductGroupsFlags WrappingAnswer = Bit(12);
        public static readonly LinkedObjectsForProductGroupsFlags WindowDimension = Bit(13);
        public static readonly LinkedObjectsForProductGroupsFlags WindowDimensionAnswer = Bit(14);
        public static readonly LinkedObjectsForProductGroupsFlags LayoutQuestion = Bit(15);
        public static readonly LinkedObjectsForProductGroupsFlags LayoutAnswer = Bit(16);
        /// <summary>
        /// Each chained name from here to WSIDtoWIDtoGPtoGPQuestiontoGPAnswer (bit 34) is its own
        /// bit: a set holding WSIDtoWIDtoQ does not hold WSIDtoWID unless that bit is ORed in too.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWID = Bit(17);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoDim = Bit(18);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoDimtoDimAns = Bit(19);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoLayoutQ = Bit(20);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoLayoutQtoLayoutA = Bit(21);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoWDim = Bit(22);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoWDimtoWDimA = Bit(23);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoQ = Bit(24);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoQtoA = Bit(25);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoWrapping = Bit(26);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoWrappingtoWrapQ = Bit(27);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoWrappingtoWrapQtoWrapA = Bit(28);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoGA = Bit(29);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoGAtoGAQuestion = Bit(30);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoGAtoGAQuestiontoGAAnswer = Bit(31);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoGP = Bit(32);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoGPtoGPQuestion = Bit(33);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDtoWIDtoGPtoGPQuestiontoGPAnswer = Bit(34);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDToMullH = Bit(35);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDToMullV = Bit(36);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDToMull = Bit(37);
        /// <summary>
        /// Bit 38 is also TreeHiddenByDatesInProductGroup, declared after GrilleType; either name
        /// matches a set holding this bit.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags TreeNode = Bit(38);
        public static readonly LinkedObjectsForProductGroupsFlags MullQuestion = Bit(39);
        public static readonly LinkedObjectsForProductGroupsFlags MullAnswer = Bit(40);
        public static readonly LinkedObjectsForProductGroupsFlags WindowSetIDToMull = Bit(41);
        public static readonly LinkedObjectsForProductGroupsFlags MullOption = Bit(42);
        public static readonly LinkedObjectsForProductGroupsFlags RoomQuestion = Bit(43);
        public static readonly LinkedObjectsForProductGroupsFlags RoomAnswer = Bit(44);
        public static readonly LinkedObjectsForProductGroupsFlags QuestionToAnswer = Bit(45);
        public static readonly LinkedObjectsForProductGroupsFlags Series = Bit(46);
        public static readonly LinkedObjectsForProductGroupsFlags WrappingQuestionToAnswer = Bit(47);
        public static readonly LinkedObjectsForProductGroupsFlags WindowsetQuestion = Bit(48);
        public static readonly LinkedObjectsForProductGroupsFlags WindowsetQuestionToAnswer = Bit(49);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleAppQuestionToAnswer = Bit(50);
        public static readonly LinkedObjectsForProductGroupsFlags MullType = Bit(51);
        public static readonly LinkedObjectsForProductGroupsFlags MullTypeAnswer = Bit(52);
        public static readonly LinkedObjectsForProductGroupsFlags MullValueH = Bit(53);
        public static readonly LinkedObjectsForProductGroupsFlags MullValueAnswerH = Bit(54);
        public static readonly LinkedObjectsForProductGroupsFlags MullValueV = Bit(55);
        public static readonly LinkedObjectsForProductGroupsFlags MullValueAnswerV = Bit(56);
        public static readonly LinkedObjectsForProductGroupsFlags MullOptionH = Bit(57);
        public static readonly LinkedObjectsForProductGroupsFlags MullOptionAnswerH = Bit(58);
        public static readonly LinkedObjectsForProductGroupsFlags MullOptionV = Bit(59);
        public static readonly LinkedObjectsForProductGroupsFlags MullOptionAnswerV = Bit(60);
        public static readonly LinkedObjectsForProductGroupsFlags MullQuestionToAnswer = Bit(61);
        /// <summary>
        /// Bits 62 and 63 are the last two kinds in the low word; the next kind starts the high
        /// word.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags WindowsetDimension = Bit(62);
        /// <summary>
        /// The top bit of the low word, 1UL &lt;&lt; 63, and the highest kind a long conversion can
        /// carry.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags WindowsetDimensionAnswer = Bit(63);
        /// <summary>
        /// The first kind in the high word: Bit(64) sets its bit 0 and leaves the low word zero, so
        /// no long conversion can produce it.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags GrilleType = Bit(64);
        // The flag of the tree's links (TreeNode: ConvertToFlags gives it), under WeltaRia.Data's name.
        public static readonly LinkedObjectsForProductGroupsFlags TreeHiddenByDatesInProductGroup = TreeNode;
        /// <summary>
        /// Index 66, not 65: the alias above takes position 65 without a bit of its own, and
        /// keeping index equal to position leaves 65 empty.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags GrillePartQuestion = Bit(66);
        public static readonly LinkedObjectsForProductGroupsFlags QuestionExpressionRule = Bit(67);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePartAnswer = Bit(68);
        public static readonly LinkedObjectsForProductGroupsFlags AnswerExpressionRule = Bit(69);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePriceMatrixPartQuestion = Bit(70);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePriceMatrixQuestionExpressionRule = Bit(71);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePriceMatrixPartAnswer = Bit(72);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePriceMatrixAnswerExpressionRule = Bit(73);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleAppAnswerExpressionRule = Bit(74);
        public static readonly LinkedObjectsForProductGroupsFlags MullOption_ProductGroups = Bit(75);
        public static readonly LinkedObjectsForProductGroupsFlags WindowSetMullOptionAvailable_ProductGroups = Bit(76);
        public static readonly LinkedObjectsForProductGroupsFlags ExtensibleMullQuestion_ProductGroups = Bit(77);
        public static readonly LinkedObjectsForProductGroupsFlags ExtensibleMullAnswer_ProductGroups = Bit(78);
        public static readonly LinkedObjectsForProductGroupsFlags DeckMullOption_CPFRules = Bit(79);
        public static readonly LinkedObjectsForProductGroupsFlags DeckMullOptionAvailable_CPFRules = Bit(80);
        public static readonly LinkedObjectsForProductGroupsFlags MullOption_CPFRules = Bit(81);
        public static readonly LinkedObjectsForProductGroupsFlags PanningMullOption_CPFRules = Bit(82);
        public static readonly LinkedObjectsForProductGroupsFlags WindowSetMullOptionAvailable_CPFRules = Bit(83);
        public static readonly LinkedObjectsForProductGroupsFlags MullQuestion_CPFRules = Bit(84);
        public static readonly LinkedObjectsForProductGroupsFlags MullAnswer_CPFRules = Bit(85);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDAndGAIAndWID = Bit(86);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleAppID = Bit(87);
        public static readonly LinkedObjectsForProductGroupsFlags HierarchyToGrilleAppID = Bit(88);
        public static readonly LinkedObjectsForProductGroupsFlags VendorSubdivisionToGrilleAppID = Bit(89);
        public static readonly LinkedObjectsForProductGroupsFlags HierarchyToGrilleAppIDAndQS = Bit(90);
        public static readonly LinkedObjectsForProductGroupsFlags VendorSubdivisionToGrilleAppIDAndQS = Bit(91);
        public static readonly LinkedObjectsForProductGroupsFlags WSIDAndGPIAndWID = Bit(92);
        public static readonly LinkedObjectsForProductGroupsFlags GrillePatternID = Bit(93);
        public static readonly LinkedObjectsForProductGroupsFlags HierarchyToGrillePatternID = Bit(94);
        public static readonly LinkedObjectsForProductGroupsFlags VendorWorkplaceVersionToGrillePatternID = Bit(95);
        public static readonly LinkedObjectsForProductGroupsFlags WindowGrilleApp = Bit(96);
        public static readonly LinkedObjectsForProductGroupsFlags CPFGrilleApp = Bit(97);
        public static readonly LinkedObjectsForProductGroupsFlags CPFWindowGrilleApp = Bit(98);
        public static readonly LinkedObjectsForProductGroupsFlags WindowGrillePattern = Bit(99);
        public static readonly LinkedObjectsForProductGroupsFlags CPFGrillePattern = Bit(100);
        public static readonly LinkedObjectsForProductGroupsFlags CPFWindowGrillePattern = Bit(101);
        public static readonly LinkedObjectsForProductGroupsFlags Question_Repl_Qs_for_GpiWidWsidClientbColId = Bit(102);
        public static readonly LinkedObjectsForProductGroupsFlags Question_Std = Bit(103);
        public static readonly LinkedObjectsForProductGroupsFlags Answer_For_GpiWidWsidClientbColid_QuestionID = Bit(104);
        public static readonly LinkedObjectsForProductGroupsFlags Answer_Std = Bit(105);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleStyleQuestion = Bit(106);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleStyleAnswer = Bit(107);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleAppQuestionAnswer = Bit(108);
        public static readonly LinkedObjectsForProductGroupsFlags Windowsets = Bit(109);
        public static readonly LinkedObjectsForProductGroupsFlags DimensionsInSeries = Bit(110);
        // The flags of WeltaRia.Data's window set link names (as in LinkedObjectsForProductGroups) and of its MullOption key.
        public static readonly LinkedObjectsForProductGroupsFlags DimensionInWindowsetBOM1 = WSIDtoDim;
        /// <summary>
        /// Static readonly initializers run in text order, so this alias and the three beside it
        /// copy fields already set above; moved above WSIDtoDim or the others they copy, they would
        /// copy the zero default and equal None.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags DimensionInWindowsetBOM2 = WSIDtoLayoutQ;
        public static readonly LinkedObjectsForProductGroupsFlags AnswerInWindowsetBOM1 = WSIDtoDimtoDimAns;
        public static readonly LinkedObjectsForProductGroupsFlags AnswerInWindowsetBOM2 = WSIDtoLayoutQtoLayoutA;
        /// <summary>
        /// Numbering resumes at 115 after the four aliases at positions 111 to 114.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags QuestionAnswer = Bit(115);
        public static readonly LinkedObjectsForProductGroupsFlags LayoutQuestionBOM1 = Bit(116);
        public static readonly LinkedObjectsForProductGroupsFlags LayoutQuestionAnswerBOM1 = Bit(117);
        public static readonly LinkedObjectsForProductGroupsFlags LayoutQuestionAnswer = Bit(118);
        /// <summary>
        /// Three aliases at positions 119 to 121 copy MullOption's bit 42, WSIDToMullV's 36 and
        /// WSIDToMullH's 35, so each pair tests equal; MullVerticalAllObjects then resumes at 122.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags WindowMullOption = MullOption;
        public static readonly LinkedObjectsForProductGroupsFlags WindowMullVerticalOption = WSIDToMullV;
        public static readonly LinkedObjectsForProductGroupsFlags WindowMullHorizontalOption = WSIDToMullH;
        public static readonly LinkedObjectsForProductGroupsFlags MullVerticalAllObjects = Bit(122);
        public static readonly LinkedObjectsForProductGroupsFlags MullVerticalAllAnswers = Bit(123);
        public static readonly LinkedObjectsForProductGroupsFlags MullHorizontalAllObjects = Bit(124);
        public static readonly LinkedObjectsForProductGroupsFlags MullHorizontalAllAnswers = Bit(125);
        public static readonly LinkedObjectsForProductGroupsFlags Mull = Bit(126);
        /// <summary>
        /// The last kind in the high word, its bit 63.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags HorizontalMullOption = Bit(127);
        /// <summary>
        /// The first kind in the top word, its bit 0; only this word holds kinds 128 and up.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags VerticalMullOption = Bit(128);
        public static readonly LinkedObjectsForProductGroupsFlags Mull_HorizMull = Bit(129);
        public static readonly LinkedObjectsForProductGroupsFlags HorizMullOption = Bit(130);
        public static readonly LinkedObjectsForProductGroupsFlags Mull_VertMull = Bit(131);
        /// <summary>
        /// The highest named kind, 132, bit 4 of the top word.
        /// </summary>
        public static readonly LinkedObjectsForProductGroupsFlags VertMullOption = Bit(132);

        /// <summary>The set whose first 64 kinds are the bits of the number (a flags value written as a number).</summary>
        public static explicit operator LinkedObjectsForProductGroupsFlags(long bits)
        {
            // The long's bits become the low word and the other two words are zero, so only kinds
            // 0 to 63 can come through: (LinkedObjectsForProductGroupsFlags)6L holds GrillePattern
            // and GrilleApp, bits 1 and 2.
            return new LinkedObjectsForProductGroupsFlags((ulong)bits, 0);
        }

        public static LinkedObjectsForProductGroupsFlags operator |(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            // Union, word by word: WindowSet | GrilleType gives low 1 and high 1, the set of kinds
            // 0 and 64; ORing a kind already present changes nothing.
            return new LinkedObjectsForProductGroupsFlags(a.m_uLow | b.m_uLow, a.m_uHigh | b.m_uHigh, a.m_uTop | b.m_uTop);
        }

        public static LinkedObjectsForProductGroupsFlags operator &(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            // Intersection, word by word; with one kind as b the result is that kind when a holds
            // it and None otherwise, e.g. (WindowSet | Question) & Question == Question.
            return new LinkedObjectsForProductGroupsFlags(a.m_uLow & b.m_uLow, a.m_uHigh & b.m_uHigh, a.m_uTop & b.m_uTop);
        }

        public static bool operator ==(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            // Value equality through Equals; being a struct, neither operand can be null.
            return a.Equals(b);
        }

        public static bool operator !=(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            return !a.Equals(b);
        }

        public bool Equals(LinkedObjectsForProductGroupsFlags other)
        {
            // Equal only when all three words match, so sets differing in any kind from 0 to 191
            // are unequal.
            return m_uLow == other.m_uLow && m_uHigh == other.m_uHigh && m_uTop == other.m_uTop;
        }

        public override bool Equals(object obj)
        {
            // A boxed set of this type compares by value; null or any other type gives false.
            return obj is LinkedObjectsForProductGroupsFlags && Equals((LinkedObjectsForProductGroupsFlags)obj);
        }

        public override int GetHashCode()
        {
            // XOR folds the three words into one before hashing, so equal sets always hash alike,
            // as dictionaries and hash sets need; distinct sets can collide, e.g. WindowSet (low
            // 1) and GrilleType (high 1) both fold to 1.
            return (m_uLow ^ m_uHigh ^ m_uTop).GetHashCode();
        }
    }
}
