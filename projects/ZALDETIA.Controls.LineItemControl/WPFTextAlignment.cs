using System.Windows;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// A text cell's alignment: FromStyle keeps the style's; the others are cast to TextAlignment.
  /// </summary>
  public enum WPFTextAlignment {
    FromStyle = -1,
    Left = TextAlignment.Left,
    Right = TextAlignment.Right,
    Center = TextAlignment.Center,
    Justify = TextAlignment.Justify
  }
}
