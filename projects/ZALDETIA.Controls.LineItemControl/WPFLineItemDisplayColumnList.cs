using System.Collections.Generic;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The header's columns in display order. Row grids take one grid column per visible column and
  /// one more for its splitter. The price grid holds the columns from PriceName to the customer
  /// extended price.
  /// </summary>
  public class WPFLineItemDisplayColumnList : Dictionary<LineItemDisplayColumns, WPFLineItemDisplayColumn> {
    /// <summary>The columns in the order they were added (the display order).</summary>
    private readonly List<WPFLineItemDisplayColumn> m_oOrder = new List<WPFLineItemDisplayColumn>();

    public void Add(WPFLineItemDisplayColumn column) {
      Add(column.LineItemDisplayColumn, column);
      m_oOrder.Add(column);
      SetDisplayIndices();
    }

    /// <summary>The visible columns keyed by their main-grid display index.</summary>
    public SortedList<int, WPFLineItemDisplayColumn> Visible {
      get {
        SetDisplayIndices();
        SortedList<int, WPFLineItemDisplayColumn> visible = new SortedList<int, WPFLineItemDisplayColumn>();
        foreach (WPFLineItemDisplayColumn column in m_oOrder) {
          if (column.Visible)
            visible.Add(column.DisplayIndex, column);
        }
        return visible;
      }
    }

    /// <summary>The visible columns of the price grid keyed by their price-grid display index.</summary>
    public SortedList<int, WPFLineItemDisplayColumn> VisiblePriceColumns {
      get {
        SetDisplayIndices();
        SortedList<int, WPFLineItemDisplayColumn> visible = new SortedList<int, WPFLineItemDisplayColumn>();
        foreach (WPFLineItemDisplayColumn column in m_oOrder) {
          if (column.Visible && column.DisplayIndexForPriceGrid > -1)
            visible.Add(column.DisplayIndexForPriceGrid, column);
        }
        return visible;
      }
    }

    /// <summary>The column of this type; a column the header lacks is hidden.</summary>
    public WPFLineItemDisplayColumn GetColumn(LineItemDisplayColumns type) {
      WPFLineItemDisplayColumn column;
      if (TryGetValue(type, out column)) {
        SetDisplayIndices();
        return column;
      }
      return new WPFLineItemDisplayColumn(type, null, null, false);
    }

    private void SetDisplayIndices() {
      int index = 0;
      int priceIndex = -1;
      foreach (WPFLineItemDisplayColumn column in m_oOrder) {
        if (!column.Visible) {
          column.DisplayIndex = -1;
          column.DisplayIndexForPriceGrid = -1;
          continue;
        }
        if (column.LineItemDisplayColumn == LineItemDisplayColumns.PriceName)
          priceIndex = 0;
        column.DisplayIndex = index;
        column.DisplayIndexForPriceGrid = priceIndex;
        int width = (column.SplitterColumn != null) ? 2 : 1;
        index += width;
        if (priceIndex > -1)
          priceIndex += width;
        if (column.LineItemDisplayColumn == LineItemDisplayColumns.CustomerListExtended)
          priceIndex = -1;
      }
    }
  }
}
