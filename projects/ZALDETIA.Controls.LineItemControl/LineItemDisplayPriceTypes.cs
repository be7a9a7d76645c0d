namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Which price row a price cell belongs to; None for cells that are not prices.</summary>
  public enum LineItemDisplayPriceTypes {
    None,
    Manufacturer,
    Dealer,
    Customer
  }
}
