namespace WeltaRia
{
    /// <summary>An answer with an integer ID.</summary>
    public class AnswerInt : Answer
    {

        public int AnswerID { get; set; }

        public int IntID { get; set; }
    }
}
