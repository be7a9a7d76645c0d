using System.Windows.Controls;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// A text cell. Its style may cap its height per row span (0 = no cap) or bind it to the picture
  /// column's width.
  /// </summary>
  public class WPFTextBlock : TextBlock {
    public bool BindMaxHeightToImageHeight { get; set; }
    public double OneRowHeight { get; set; }
    public double TwoRowHeight { get; set; }
    public double ThreeRowHeight { get; set; }
    public double FourRowHeight { get; set; }
  }
}
