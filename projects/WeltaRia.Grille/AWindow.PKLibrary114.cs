namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>Runs when a question of the unit changes; a PK unit class answers the questions that follow from it.</summary>
        public virtual void QuestionChangeLogic(Question ChangedQuestion, Question OriginalQuestion)
        {
        }
    }
}
