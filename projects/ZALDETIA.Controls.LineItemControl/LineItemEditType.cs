namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The value a line item edit changes.</summary>
  public enum LineItemEditType {
    Comment,
    LineNumber,
    Quantity,
    MasterQuantity,
    DealerPrice,
    CustomerPrice,
    SKUIdentifier,
    Rejected,
    Room
  }
}
