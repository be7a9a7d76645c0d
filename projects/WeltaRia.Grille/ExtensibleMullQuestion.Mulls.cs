namespace WeltaRia
{
    public partial class ExtensibleMullQuestion
    {
        /// <summary>
        /// The question's answers (the list Question.Answers holds), typed: the list becomes an
        /// ExtensibleMullAnswerList of the same answers on first use.
        /// </summary>
        public new ExtensibleMullAnswerList Answers
        {
            get
            {
                ExtensibleMullAnswerList answers = base.Answers as ExtensibleMullAnswerList;
                if (answers == null)
                    base.Answers = answers = new ExtensibleMullAnswerList(base.Answers ?? new AnswerList());
                return answers;
            }
            set { base.Answers = value; }
        }
    }
}
