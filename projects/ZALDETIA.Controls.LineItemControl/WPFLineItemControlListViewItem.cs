using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The list item that holds one row; its content is the row's LineItemDisplayData. Its selection
  /// and mouse-over state are passed on to the row, which paints its background from them.
  /// </summary>
  public class WPFLineItemControlListViewItem : ListViewItem {
    private WPFLineItemDisplayControl DisplayControl {
      get {
        LineItemDisplayData data = Content as LineItemDisplayData;
        return (data != null) ? data.Parent : null;
      }
    }

    /// <summary>Selects this item to match the row.</summary>
    public void ForceSelectChanged(object sender, DependencyPropertyChangedEventArgs e) {
      if (DisplayControl != null)
        IsSelected = DisplayControl.IsUserSelected;
    }

    /// <summary>Highlights the row while the mouse is over this item.</summary>
    public void ForceHightlightChanged(object sender, DependencyPropertyChangedEventArgs e) {
      if (DisplayControl != null)
        DisplayControl.IsUserHighlight = IsMouseOver;
    }

    protected override void OnSelected(RoutedEventArgs e) {
      base.OnSelected(e);
      if (DisplayControl != null)
        DisplayControl.IsUserSelected = true;
    }

    protected override void OnUnselected(RoutedEventArgs e) {
      base.OnUnselected(e);
      if (DisplayControl != null)
        DisplayControl.IsUserSelected = false;
    }

    protected override void OnMouseEnter(MouseEventArgs e) {
      base.OnMouseEnter(e);
      if (DisplayControl != null) {
        DisplayControl.IsUserMouseOver = true;
        DisplayControl.IsUserHighlight = true;
      }
    }

    protected override void OnMouseLeave(MouseEventArgs e) {
      base.OnMouseLeave(e);
      if (DisplayControl != null) {
        DisplayControl.IsUserMouseOver = false;
        DisplayControl.IsUserHighlight = false;
      }
    }
  }
}
