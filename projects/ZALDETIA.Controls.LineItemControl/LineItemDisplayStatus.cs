namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Error marks a line whose data is not valid; it is drawn as a message only.</summary>
  public enum LineItemDisplayStatus {
    Normal,
    Error
  }
}
