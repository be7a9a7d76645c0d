namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The list of line item rows. Only its view option, which the rows read, is here: the list
  /// control itself is not in the tree.
  /// </summary>
  public class WPFLineItemContainer {
    /// <summary>The settings of the list now shown; null until a list is set up.</summary>
    public static LineItemControlSettings LineItemViewOption { get; set; }
  }
}
