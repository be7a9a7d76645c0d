using System;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>A line of the PO view was changed: its master and line item.</summary>
  public delegate void UpdateLineItemMasterEventHandler(Guid lineItemMasterID, Guid lineItemID);

  /// <summary>
  /// The PO view's line item list, which <see cref="LineItemMasterContainer"/> loads from the
  /// assembly and class its settings name (a customer's control; none is in the tree).
  /// </summary>
  public interface ILineItemControlPO {
    event UpdateLineItemMasterEventHandler OnUpdateLineItemMaster;
    clsQuotation Quote { get; set; }
    void Initialize(bool readOnly, object parentForm, bool showPrices, bool allowEdit, clsApplicationObject appObject, AProgrammingPoints programmingPoints, object settings);
    void AddLineItemMaster(clsLineItemMaster lineItemMaster);
  }
}
