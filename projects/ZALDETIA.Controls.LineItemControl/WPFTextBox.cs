using System.Windows.Controls;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// An edit cell. Its style may cap its height per row span (0 = no cap) or bind it to the picture
  /// column's width.
  /// </summary>
  public class WPFTextBox : TextBox {
    public bool BindMaxHeightToImageHeight { get; set; }
    public double OneRowHeight { get; set; }
    public double TwoRowHeight { get; set; }
    public double ThreeRowHeight { get; set; }
    public double FourRowHeight { get; set; }
  }
}
