namespace WeltaRia
{
    /// <summary>A question with integer answers.</summary>
    public class QuestionInt : Question
    {

        public new int QuestionID { get; set; }
    }
}
