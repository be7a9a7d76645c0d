using System.Windows.Controls;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// A header column. Row grids bind their column widths to Column (and SplitterColumn, when the
  /// column can be resized). The display indices are set by the column list.
  /// </summary>
  public class WPFLineItemDisplayColumn {
    public WPFLineItemDisplayColumn(LineItemDisplayColumns lineItemDisplayColumn, ColumnDefinition column,
        ColumnDefinition splitterColumn, bool visible) {
      LineItemDisplayColumn = lineItemDisplayColumn;
      Column = column;
      SplitterColumn = splitterColumn;
      Visible = visible;
      DisplayIndex = -1;
      DisplayIndexForPriceGrid = -1;
    }

    public LineItemDisplayColumns LineItemDisplayColumn { get; private set; }
    public ColumnDefinition Column { get; private set; }
    public ColumnDefinition SplitterColumn { get; private set; }
    public bool Visible { get; set; }

    /// <summary>Grid column of the cell in the row's main grid, splitters counted; -1 when hidden.</summary>
    public int DisplayIndex { get; set; }

    /// <summary>Grid column of the cell in the nested price grid; -1 outside it.</summary>
    public int DisplayIndexForPriceGrid { get; set; }
  }
}
