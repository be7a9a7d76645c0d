namespace WeltaRia
{
    public partial class Mull
    {
        /// <summary>The user's answer to the mull's mirror question.</summary>
        public MirrorMullTypes MirrorUserAnswer { get; set; }

        /// <summary>Whether a width may be typed: the mull's question takes a number, not only its answers.</summary>
        public bool AllowsCustomValue
        {
            get
            {
                return QuestionType == MullQuestionTypes.NumberEntry || QuestionType == MullQuestionTypes.Float
                    || QuestionType == MullQuestionTypes.FreeNumeric;
            }
        }
    }
}
