using System;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The tag of a row cell: its column and the line it shows.</summary>
  public class CellInformation {
    public CellInformation(LineItemDisplayColumns columnType, Guid lineItemMasterID, Guid lineItemID) {
      ColumnType = columnType;
      LineItemMasterID = lineItemMasterID;
      LineItemID = lineItemID;
    }

    public LineItemDisplayColumns ColumnType { get; private set; }
    public Guid LineItemMasterID { get; private set; }
    public Guid LineItemID { get; private set; }
  }
}
