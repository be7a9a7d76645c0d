namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The columns of a line item row. The header's column list holds one WPFLineItemDisplayColumn per
  /// value; SplitterColumns names the splitter column that follows a resizable column. The three
  /// prices share the price grid's columns: a row's edit and cancel take the customer's price cell
  /// under the dealer's name, and tell the two apart by the cell's price type.
  /// </summary>
  public enum LineItemDisplayColumns {
    Reserved,
    Expander,
    LineNumber,
    Quantity,
    LeadTime,
    PKVersion,
    Picture,
    Description,
    Comment,
    Rejected,
    SKU,
    PriceName,
    ManufacturerCalculatedPrice,
    ManufacturerListPrice,
    ManufacturerListExtended,
    DealerCalculatedPrice = ManufacturerCalculatedPrice,
    DealerListPrice = ManufacturerListPrice,
    DealerListExtended = ManufacturerListExtended,
    CustomerCalculatedPrice = ManufacturerCalculatedPrice,
    CustomerListPrice = ManufacturerListPrice,
    CustomerListExtended = ManufacturerListExtended,
    CustomerPromoText,
    IconDisplay,
    IconDisplayImage,
    BrandPicture,
    LineItemMessage,
    PrivateNotes,
    CustomLineItem,
    CustomLineItemExpander,
    SplitterColumns
  }
}
