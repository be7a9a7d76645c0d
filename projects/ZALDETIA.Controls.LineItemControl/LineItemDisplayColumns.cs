namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The columns of a line item row. The header's column list holds one WPFLineItemDisplayColumn per
  /// value; SplitterColumns names the splitter column that follows a resizable column.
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
    DealerCalculatedPrice,
    DealerListPrice,
    DealerListExtended,
    CustomerCalculatedPrice,
    CustomerListPrice,
    CustomerListExtended,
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
