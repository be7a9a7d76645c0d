using System.Windows;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>What every row of one line item list shares: styles, settings and the header columns.</summary>
  public class LineItemDisplaySharedResources {
    public ResourceDictionary Styles { get; set; }
    public LineItemControlSettings Settings { get; set; }
    public WPFLineItemDisplayHeader HeaderControl { get; set; }
  }
}
