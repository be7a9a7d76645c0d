namespace WeltaRia
{
    /// <summary>A cell of a grid: its row and column, -1 when not placed.</summary>
    public class GridPosition
    {
        public int RowIndex { get; set; }
        public int ColumnIndex { get; set; }

        public GridPosition(int RowIndex, int ColumnIndex)
        {
            this.RowIndex = RowIndex;
            this.ColumnIndex = ColumnIndex;
        }
    }
}
