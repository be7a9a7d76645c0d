namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>What a button cell of a line item row does when it is clicked.</summary>
  public enum ButtonTypes {
    None,
    Expander,
    CustomControlExpander,
    ManufacturerCustomPriceForm,
    DealerCustomPriceForm,
    CustomerCustomPriceForm
  }
}
