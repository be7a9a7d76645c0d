namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Where an icon group goes in the row grid (row, then column) and which icon list it shows.</summary>
  public class LineItemDisplayIconInfo {
    public LineItemDisplayIconInfo(int row, int column, LineItemDisplayColumns lineItemColumn) {
      Row = row;
      Column = column;
      LineItemColumn = lineItemColumn;
    }

    public int Row { get; private set; }
    public int Column { get; private set; }
    public LineItemDisplayColumns LineItemColumn { get; private set; }
  }
}
