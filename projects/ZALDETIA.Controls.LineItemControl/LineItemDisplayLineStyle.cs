using System.Drawing;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>How a line item row is coloured; white unless the line has a colour of its own.</summary>
  public class LineItemDisplayLineStyle {
    public Color BackColor { get; set; } = Color.White;
  }
}
