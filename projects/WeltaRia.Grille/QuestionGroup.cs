namespace WeltaRia
{
    public class QuestionGroup
    {
        public string BackendName { get; set; }

        public QuestionList Questions { get; } = new QuestionList();

        /// <summary>A copy of the group with copies of its questions.</summary>
        public QuestionGroup Clone()
        {
            QuestionGroup copy = new QuestionGroup { BackendName = BackendName };
            foreach (Question question in Questions)
                copy.Questions.Add(question.Clone());
            return copy;
        }
    }
}
