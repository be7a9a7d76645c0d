namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Full shows prices, icons and messages on several rows; Lite shows one row.</summary>
  public enum LineItemControlViews {
    Full,
    Lite
  }
}
