using TormeVex;

namespace WeltaRia
{
    public partial class AnswerList
    {
        /// <summary>The answers as the array list the PK library's filters walk (the same answer objects).</summary>
        public static explicit operator ZALDETIAArrayList3(AnswerList Answers)
        {
            ZALDETIAArrayList3 list = new ZALDETIAArrayList3();
            if (Answers != null) list.AddRange(Answers);
            return list;
        }
    }
}
