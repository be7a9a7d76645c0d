namespace WeltaRia
{
    /// <summary>
    /// What a question and a dimension have in common for the PK library's rating rules (WeltaRia.PKLibrary.Derived): the
    /// kind of question, its answers and its current answer.
    /// </summary>
    public interface ICommonQAndA
    {
        QuestionTypes QuestionType { get; }
        AnswerList Answers { get; }
        Answer CurrentAnswer { get; }
    }

    public partial class Question : ICommonQAndA
    {
    }
}
