namespace WeltaRia
{
    /// <summary>A cell of a grid: its row and column, -1 when not placed.</summary>
    public class GridPosition
    {
        public int Row { get; set; }
        public int Column { get; set; }

        public GridPosition(int RowIndex, int ColumnIndex)
        {
            Row = RowIndex;
            Column = ColumnIndex;
        }
    }
}
