namespace TormeVex.NameValue
{
    public partial class NameGUID
    {
        /// <summary>A number the editor's data access reads with the name (a question's QuestionTypes value).</summary>
        public int QuantityValue { get; set; }
    }
}
