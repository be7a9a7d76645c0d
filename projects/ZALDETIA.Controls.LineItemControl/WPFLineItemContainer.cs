using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex.Quotation;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>A row of the list was double-clicked: its master, and its line item (null on a master's row).</summary>
  public delegate void LineItemDoubleClickEventHandler(clsLineItemMaster lineItemMaster, clsLineItem lineItem);

  /// <summary>A value of a row was edited in the list.</summary>
  public delegate void LineItemEditEventHandler(clsLineItemMaster lineItemMaster, clsLineItem lineItem, LineItemEditType editType, LineItemEditedData newData);

  /// <summary>
  /// The list of line item rows: a row for each line item master and, under it, one for each of its
  /// line items (the first only when the settings say so). The rows' WPF controls (the
  /// WPFLineItemDisplayControl) are not built here: WPF does not run under Mono, so the list keeps
  /// the rows' data, the selection and the view.
  /// </summary>
  public class WPFLineItemContainer {
    /// <summary>The settings of the list now shown; null until a list is set up.</summary>
    public static LineItemControlSettings LineItemViewOption { get; set; }

    private readonly List<LineItemRow> m_Rows = new List<LineItemRow>();

    public event LineItemDoubleClickEventHandler LineItemDoubleClick;
    public event LineItemEditEventHandler LineItemDataEdited;

    public LineItemControlSettings Settings { get; private set; }
    public LineItemRow SelectedLineItem { get; private set; }

    /// <summary>Takes the list's settings, which its rows read; the view flags are the list control's.</summary>
    public void Initialize(LineItemControlSettings settings, bool allowDragDrop, bool showHeader, bool readOnly) {
      Settings = settings;
      LineItemViewOption = settings;
    }

    public void AddLineItemMaster(clsLineItemMaster lineItemMaster) {
      m_Rows.AddRange(CreateRows(lineItemMaster));
    }

    /// <summary>Selects the master's row; nothing is selected when the master is not in the list.</summary>
    public void SelectLineItemMaster(clsLineItemMaster lineItemMaster) {
      SelectedLineItem = m_Rows.FirstOrDefault(row => row.IsLineItemMaster && row.LineItemMaster == lineItemMaster);
    }

    /// <summary>Builds the master's rows again from the master, in the same place of the list.</summary>
    public void RefreshLineItemMaster(Guid lineItemMasterID) {
      int index = m_Rows.FindIndex(row => row.LineItemMaster.LineItemMasterID == lineItemMasterID);
      if (index < 0)
        return;
      clsLineItemMaster lineItemMaster = m_Rows[index].LineItemMaster;
      bool selected = SelectedLineItem != null && SelectedLineItem.LineItemMaster == lineItemMaster;
      m_Rows.RemoveAll(row => row.LineItemMaster == lineItemMaster);
      m_Rows.InsertRange(index, CreateRows(lineItemMaster));
      if (selected)
        SelectLineItemMaster(lineItemMaster);
    }

    public void DeleteLineItemMaster(clsLineItemMaster lineItemMaster) {
      m_Rows.RemoveAll(row => row.LineItemMaster == lineItemMaster);
      if (SelectedLineItem != null && SelectedLineItem.LineItemMaster == lineItemMaster)
        SelectedLineItem = null;
    }

    /// <summary>Empties the list; the selection goes with the rows when clearSelection.</summary>
    public void ClearAllItems(bool clearSelection) {
      m_Rows.Clear();
      if (clearSelection)
        SelectedLineItem = null;
    }

    /// <summary>Shows the list in the view given; the rows are added again by the caller.</summary>
    public void ReDrawColumns(LineItemControlViews view) {
      if (Settings != null)
        Settings.LineItemControlView = view;
    }

    /// <summary>
    /// A row of the list: its master, and its line item; a master's row holds the master's line item
    /// when it has only one (WPFLineItemDisplayControl shows no child lines under it: its row is the line's). The control's row
    /// data (LineItemDisplayData) holds WPF types, which Mono cannot load.
    /// </summary>
    public class LineItemRow {
      public clsLineItemMaster LineItemMaster { get; set; }
      public clsLineItem LineItem { get; set; }
      public bool IsLineItemMaster { get; set; }
    }

    private IEnumerable<LineItemRow> CreateRows(clsLineItemMaster lineItemMaster) {
      var rows = new List<LineItemRow> { new LineItemRow { LineItemMaster = lineItemMaster, IsLineItemMaster = true,
        LineItem = lineItemMaster.LineItems.Count == 1 ? lineItemMaster.LineItems[0] : null } };
      foreach (clsLineItem lineItem in lineItemMaster.LineItems) {
        rows.Add(CreateRow(lineItemMaster, lineItem));
        if (Settings != null && Settings.ShowFirstLIOnly)
          break;
      }
      return rows;
    }

    private LineItemRow CreateRow(clsLineItemMaster lineItemMaster, clsLineItem lineItem) {
      return new LineItemRow { LineItemMaster = lineItemMaster, LineItem = lineItem };
    }
  }
}
