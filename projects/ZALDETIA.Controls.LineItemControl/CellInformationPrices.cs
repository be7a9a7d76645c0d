using System;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The tag of a price cell: also its price row and, for extra rows, the grid row number.</summary>
  public class CellInformationPrices : CellInformation {
    public CellInformationPrices(LineItemDisplayColumns columnType, LineItemDisplayPriceTypes priceType,
        Guid lineItemMasterID, Guid lineItemID, int gridRowNumber)
      : base(columnType, lineItemMasterID, lineItemID) {
      PriceType = priceType;
      GridRowNumber = gridRowNumber;
    }

    public LineItemDisplayPriceTypes PriceType { get; private set; }
    public int GridRowNumber { get; private set; }
  }
}
