namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The header of the line item list: the columns every row lines up with.</summary>
  public class WPFLineItemDisplayHeader {
    public WPFLineItemDisplayColumnList ColumnList { get; } = new WPFLineItemDisplayColumnList();
  }
}
