namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Asks a line item row to draw itself again, rebuilding its cells when clearExistingControls.</summary>
  public delegate void RefreshLineEventHandler(bool clearExistingControls);
}
