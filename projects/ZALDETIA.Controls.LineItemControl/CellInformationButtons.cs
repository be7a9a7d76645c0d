using System;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The tag of a button cell: also what the button does.</summary>
  public class CellInformationButtons : CellInformation {
    public CellInformationButtons(LineItemDisplayColumns columnType, ButtonTypes buttonType,
        Guid lineItemMasterID, Guid lineItemID)
      : base(columnType, lineItemMasterID, lineItemID) {
      ButtonType = buttonType;
    }

    public ButtonTypes ButtonType { get; private set; }
  }
}
