/*
 * Looks up a WPF Style in a ResourceDictionary and assigns it to a row part. The key joins the
 * location, the view, the linking object's ToString text and a fixed kind word. Each public Apply
 * method passes its own kind word to the private Apply, so they all share the same lookup and the
 * same no-op fallbacks. The dictionary is passed in on every call and nothing is cached, so a
 * replaced dictionary takes effect at the next call.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// Styles the parts of a line item row from the shared style dictionary. A part's style is found
  /// under the key location + view + linking object + kind (for example "RowFullDescriptionTextBlock");
  /// a part whose key is missing, or any part when no styles are loaded, keeps WPF's default look.
  /// </summary>
  public static class StyleHelper {
    /// <summary>
    /// Row is the only named location, so keys built from it start with "Row".
    /// </summary>
    public enum StyleLocations { Row }
    public enum RowNumbers { One, Two, Three, Four, Custom }
    public enum PriceRowNumbers { PriceOne, PriceTwo, PriceThree }

    /// <summary>
    /// ColumnDefinition and RowDefinition derive from FrameworkContentElement, not
    /// FrameworkElement, so Apply sets their style through its second branch.
    /// </summary>
    public static void ApplyColumnDefStyle(ResourceDictionary styles, ColumnDefinition column, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, column, "ColumnDefinition", link, view, location);
    }

    public static void ApplyRowDefStyle(ResourceDictionary styles, RowDefinition row, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, row, "RowDefinition", link, view, location);
    }

    public static void ApplyBorderStyle(ResourceDictionary styles, Border border, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, border, "Border", link, view, location);
    }

    public static void ApplyTextBlockStyle(ResourceDictionary styles, TextBlock textBlock, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, textBlock, "TextBlock", link, view, location);
    }

    /// <summary>
    /// The kind word is "EditBlock", not the type name TextBox, so style keys for edit cells end in
    /// "EditBlock".
    /// </summary>
    public static void ApplyEditBlockStyle(ResourceDictionary styles, TextBox textBox, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, textBox, "EditBlock", link, view, location);
    }

    public static void ApplyButtonStyle(ResourceDictionary styles, Button button, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, button, "Button", link, view, location);
    }

    public static void ApplyToggleButtonStyle(ResourceDictionary styles, ToggleButton button, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, button, "ToggleButton", link, view, location);
    }

    public static void ApplyCheckboxStyle(ResourceDictionary styles, CheckBox checkBox, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, checkBox, "CheckBox", link, view, location);
    }

    public static void ApplyImageStyle(ResourceDictionary styles, Image image, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, image, "Image", link, view, location);
    }

    public static void ApplyLabelStyle(ResourceDictionary styles, Label label, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, label, "Label", link, view, location);
    }

    public static void ApplyScrollViewerStyle(ResourceDictionary styles, ScrollViewer viewer, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, viewer, "ScrollViewer", link, view, location);
    }

    public static void ApplyWrapPanelStyle(ResourceDictionary styles, WrapPanel panel, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, panel, "WrapPanel", link, view, location);
    }

    /// <summary>
    /// The kind word is spelled "PopUp" with a capital U, and keys must match that spelling.
    /// </summary>
    public static void ApplyPopUpStyle(ResourceDictionary styles, Popup popup, object link, LineItemControlViews view, StyleLocations location) {
      Apply(styles, popup, "PopUp", link, view, location);
    }

    private static void Apply(ResourceDictionary styles, DependencyObject element, string kind, object link,
        LineItemControlViews view, StyleLocations location) {
      if (styles == null)
        return;
      // For a link of value X in view V, the key is "Row" + V + X + kind. An enum link contributes
      // its member name. A null link throws here, because ToString is called on it.
      Style style = styles[location.ToString() + view.ToString() + link.ToString() + kind] as Style;
      // The indexer gives null for a missing key, and "as" gives null for a resource that is not a
      // Style, so both cases leave the element unstyled.
      if (style == null)
        return;
      // An element that is neither kind of framework object is left unchanged.
      if (element is FrameworkElement)
        ((FrameworkElement)element).Style = style;
      else if (element is FrameworkContentElement)
        ((FrameworkContentElement)element).Style = style;
    }
  }
}
