namespace WeltaRia
{
    /// <summary>One cell of an answer grid (AnswerGridCell); no caller reads a cell through it yet.</summary>
    public interface IAnswerGridCell
    {
    }
}
