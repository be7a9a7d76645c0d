namespace WeltaRia
{
    /// <summary>A question of a preference.</summary>
    public class clsPrefQuestion
    {

        public QuestionTypes QuestionType { get; set; }

        public string Name { get; set; }

        public clsPrefAnswerList Answers { get; } = new clsPrefAnswerList();

        public void AddAnswer(clsPrefAnswer answer)
        {
            Answers.Add(answer);
        }

        /// <summary>The questions dialog lists the questions by name.</summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
