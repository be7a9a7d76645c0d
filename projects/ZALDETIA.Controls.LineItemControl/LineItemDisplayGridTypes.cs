namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The grid a cell is placed in: the row's main grid or the nested price grid.</summary>
  public enum LineItemDisplayGridTypes {
    Main,
    Price
  }
}
