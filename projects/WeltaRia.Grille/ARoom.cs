namespace WeltaRia
{
    /// <summary>A room of a quote and its questions.</summary>
    public class ARoom : AVSAObject
    {

        public QuestionList RoomQuestions { get; } = new QuestionList();
    }
}
