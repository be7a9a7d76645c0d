namespace WeltaRia
{
    /// <summary>
    /// An answer grid of TCell cells under THeader header rows (AnswerGrid); no caller reads a grid
    /// through it yet.
    /// </summary>
    public interface IAnswerGrid<TCell, THeader> where TCell : IAnswerGridCell
    {
    }
}
