using System.Windows.Forms;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The Windows Forms control a form places for its line item list, with the list
  /// (<see cref="WPFLineItemContainer"/>) it shows.
  /// </summary>
  public class WPFLineItemControl : UserControl {
    public WPFLineItemContainer LineItemContainer { get; } = new WPFLineItemContainer();
  }
}
