using System;

namespace TormeVex.ProductGroups
{
    /// <summary>
    /// A set of LinkedObjectsForProductGroups kinds, one bit each. There are 65 kinds, more than
    /// the 64 bits an enum can hold, so the set is two 64-bit words with the | and &amp; of a
    /// flags enum.
    /// </summary>
    [Serializable]
    public struct LinkedObjectsForProductGroupsFlags : IEquatable<LinkedObjectsForProductGroupsFlags>
    {
        private readonly ulong m_uLow;
        private readonly ulong m_uHigh;

        private LinkedObjectsForProductGroupsFlags(ulong Low, ulong High)
        {
            m_uLow = Low;
            m_uHigh = High;
        }

        private static LinkedObjectsForProductGroupsFlags Bit(int Index)
        {
            return Index < 64 ? new LinkedObjectsForProductGroupsFlags(1UL << Index, 0) : new LinkedObjectsForProductGroupsFlags(0, 1UL << (Index - 64));
        }

        public static readonly LinkedObjectsForProductGroupsFlags None = new LinkedObjectsForProductGroupsFlags(0, 0);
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
        public static readonly LinkedObjectsForProductGroupsFlags WindowsetDimension = Bit(62);
        public static readonly LinkedObjectsForProductGroupsFlags WindowsetDimensionAnswer = Bit(63);
        public static readonly LinkedObjectsForProductGroupsFlags GrilleType = Bit(64);

        public static LinkedObjectsForProductGroupsFlags operator |(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            return new LinkedObjectsForProductGroupsFlags(a.m_uLow | b.m_uLow, a.m_uHigh | b.m_uHigh);
        }

        public static LinkedObjectsForProductGroupsFlags operator &(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            return new LinkedObjectsForProductGroupsFlags(a.m_uLow & b.m_uLow, a.m_uHigh & b.m_uHigh);
        }

        public static bool operator ==(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            return a.Equals(b);
        }

        public static bool operator !=(LinkedObjectsForProductGroupsFlags a, LinkedObjectsForProductGroupsFlags b)
        {
            return !a.Equals(b);
        }

        public bool Equals(LinkedObjectsForProductGroupsFlags other)
        {
            return m_uLow == other.m_uLow && m_uHigh == other.m_uHigh;
        }

        public override bool Equals(object obj)
        {
            return obj is LinkedObjectsForProductGroupsFlags && Equals((LinkedObjectsForProductGroupsFlags)obj);
        }

        public override int GetHashCode()
        {
            return (m_uLow ^ m_uHigh).GetHashCode();
        }
    }
}
