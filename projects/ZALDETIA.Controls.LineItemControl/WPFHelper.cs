using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>WPF helpers of the line item list.</summary>
  public static class WPFHelper {
    /// <summary>
    /// True when the mouse is over an edit box, a button, a check box or a scroll bar inside the
    /// visual: controls that handle their own clicks.
    /// </summary>
    public static bool IsMouseOverStandardExcludedTypes(Visual visual) {
      IInputElement input = visual as IInputElement;
      if (input == null)
        return false;
      HitTestResult hit = VisualTreeHelper.HitTest(visual, Mouse.GetPosition(input));
      DependencyObject element = (hit != null) ? hit.VisualHit : null;
      while (element != null && element != visual) {
        if (element is TextBox || element is ButtonBase || element is ScrollBar)
          return true;
        element = VisualTreeHelper.GetParent(element);
      }
      return false;
    }
  }
}
