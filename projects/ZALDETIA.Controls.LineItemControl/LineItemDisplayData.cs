/*
 * Holds one row's values and forwards the row's actions to whoever subscribes. The list fills the
 * values. The row asks AllowEdit, AllowEditedText and the price row methods what to show. On an
 * edit it calls LineItemEdited, which stores the new value and raises Edited. The Activate and
 * Refresh methods only raise their events. SharedResources must be set before any method that
 * reads the settings or the header is called.
 */
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The data of one line item row: a line item master (LineItem null) or one of its line items.
  /// The list fills the texts, prices and images; the row reads them, asks here what may be shown
  /// and edited, and reports clicks and edits back through the events.
  /// </summary>
  public class LineItemDisplayData {
    /// <summary>
    /// These three refresh events are raised only by RefreshAllInformation, RefreshThisParentLine
    /// and RefreshAllChildLines. Each passes on the caller's clearExistingControls flag.
    /// </summary>
    public event RefreshLineEventHandler RefreshLine;
    public event RefreshLineEventHandler RefreshParentLine;
    public event RefreshLineEventHandler RefreshChildLines;
    public event EventHandler ChildLineVisibilityChanged;
    public event EventHandler<CellInformationButtons> ButtonClick;
    public event EventHandler<IconInformation> IconClick;
    public event EventHandler MouseDoubleClick;
    public event EventHandler MouseRightClick;
    public event EventHandler Selected;
    public event DragEventHandler DragEnter;
    public event Action<LineItemEditType, LineItemEditedData> Edited;

    public WPFLineItemDisplayControl Parent { get; set; }
    public WPFLineItemControlListViewItem ParentListViewItem { get; set; }
    public bool SelectedViaCode { get; set; }
    /// <summary>
    /// AllowEdit with a price type, PriceRowIsVisible, GetPriceRowLocation, EditPriceScreenAllowed
    /// and ListPriceIsVisible read through this. A row without it throws NullReferenceException
    /// from those calls.
    /// </summary>
    public LineItemDisplaySharedResources SharedResources { get; set; }
    public LineItemDisplayLineStyle LineStyle { get; set; } = new LineItemDisplayLineStyle();
    public LineItemDisplayStatus DisplayStatus { get; set; }

    public clsLineItemMaster LineItemMaster { get; set; }
    public clsLineItem LineItem { get; set; }
    /// <summary>
    /// A row with no line item stands for its master, so clearing LineItem turns the row into a
    /// master row.
    /// </summary>
    public bool IsLineItemMaster { get { return LineItem == null; } }
    public bool IsLineItem { get { return LineItem != null; } }

    public string LineNumber { get; set; } = string.Empty;
    public WPFTextAlignment LineNumberAlignment { get; set; } = WPFTextAlignment.FromStyle;
    public double Quantity { get; set; }
    public string LeadTime { get; set; } = string.Empty;
    public string PKVersion { get; set; } = string.Empty;
    public string Description { get; set; } = string.Empty;
    public string LongDescription { get; set; } = string.Empty;
    public string Comment { get; set; } = string.Empty;
    public string SKUIdentifier { get; set; } = string.Empty;
    public bool Rejected { get; set; }
    public string LineItemControlMessage { get; set; } = string.Empty;

    /// <summary>
    /// Prices are kept as display text. LineItemEdited writes them in the current culture's
    /// currency format, and GetCalculatedPriceInformationForLineItem parses the extended ones back.
    /// </summary>
    public string ManufacturerPrice { get; set; } = string.Empty;
    public string ManufacturerList { get; set; } = string.Empty;
    public string ManufacturerExtended { get; set; } = string.Empty;
    public string DealerPrice { get; set; } = string.Empty;
    public string DealerList { get; set; } = string.Empty;
    public string DealerExtended { get; set; } = string.Empty;
    public string CustomerPrice { get; set; } = string.Empty;
    public string CustomerList { get; set; } = string.Empty;
    public string CustomerExtended { get; set; } = string.Empty;
    public AppliedCustomerPromotionList CustomerPromotions { get; set; }

    public BitmapImage DisplayImage { get; set; }
    public BitmapImage DisplayImageForToolTip { get; set; }
    public bool HasBlankImage { get; set; }
    public ArrayList PrimeContainters { get; set; }
    public bool HasPrimeContainters { get { return PrimeContainters != null && PrimeContainters.Count > 0; } }
    public ImageSource IconDisplayImage { get; set; }
    public Collection<Image> IconList { get; } = new Collection<Image>();
    public Collection<Image> BrandIconList { get; } = new Collection<Image>();

    /// <summary>The columns (not prices) the user may edit on this row.</summary>
    public Collection<LineItemDisplayColumns> EditableColumns { get; } = new Collection<LineItemDisplayColumns>();
    public bool AllowDrop { get; set; }
    /// <summary>
    /// Starts enabled and changes only through EnableDragAndDrop and DisableDragAndDrop.
    /// </summary>
    public bool DragAndDropEnabled { get; private set; } = true;
    public bool LineItemControlDataEdit { get; private set; }
    public bool LineItemControlDataEventInProgress { get; private set; }

    public bool AllowEdit(LineItemDisplayColumns column) {
      return EditableColumns.Contains(column);
    }

    /// <summary>Dealer and customer calculated prices follow the settings' edit flags.</summary>
    public bool AllowEdit(LineItemDisplayColumns column, LineItemDisplayPriceTypes priceType) {
      // The dealer and customer calculated price columns have the same enum value as the
      // manufacturer one, so the column alone cannot tell them apart. The price type decides. A
      // manufacturer calculated price falls through to EditableColumns.
      if (column == LineItemDisplayColumns.DealerCalculatedPrice && priceType == LineItemDisplayPriceTypes.Dealer)
        return SharedResources.Settings.EditDlrPrice;
      if (column == LineItemDisplayColumns.CustomerCalculatedPrice && priceType == LineItemDisplayPriceTypes.Customer)
        return SharedResources.Settings.EditCtrPrice;
      return AllowEdit(column);
    }

    /// <summary>Line numbers take whole numbers, quantities numbers and prices currency amounts.</summary>
    public bool AllowEditedText(LineItemDisplayColumns column, LineItemDisplayPriceTypes priceType, string text) {
      // LineNumber and Quantity are checked whatever the price type is. Any other column with
      // price type None accepts any text.
      double value;
      switch (column) {
        // NumberStyles.None allows digits only. In en-US "12" passes, but "-1", " 12" and "1,2"
        // fail, and so does a value above int.MaxValue.
        case LineItemDisplayColumns.LineNumber:
          int number;
          return int.TryParse(text, NumberStyles.None, CultureInfo.CurrentCulture, out number);
        // NumberStyles.Float allows a sign, a decimal point, an exponent and surrounding white
        // space, but no thousands separator. In en-US "2.5" passes and "1,000" fails.
        case LineItemDisplayColumns.Quantity:
          return double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out value);
      }
      // NumberStyles.Currency also allows the currency symbol, thousands separators and
      // parentheses, so in en-US "$1,234.50" passes.
      if (priceType != LineItemDisplayPriceTypes.None)
        return double.TryParse(text, NumberStyles.Currency, CultureInfo.CurrentCulture, out value);
      return true;
    }

    /// <summary>Stores the edit on this row, then tells the list which value changed.</summary>
    public void LineItemEdited(LineItemEditType editType, LineItemEditedData data) {
      // NewData must be a string for the comment, line number, SKU and quantity edits, a double
      // for the two prices and a bool? for Rejected. Any other type throws InvalidCastException. A
      // Room edit changes nothing here and only raises Edited.
      switch (editType) {
        case LineItemEditType.Comment: Comment = (string)data.NewData; break;
        case LineItemEditType.LineNumber: LineNumber = (string)data.NewData; break;
        case LineItemEditType.SKUIdentifier: SKUIdentifier = (string)data.NewData; break;
        case LineItemEditType.Quantity:
        case LineItemEditType.MasterQuantity:
          // Parse's default styles accept all that the Float check in AllowEditedText accepts.
          // Text that passed that check parses here, while other text throws FormatException.
          Quantity = double.Parse((string)data.NewData, CultureInfo.CurrentCulture);
          break;
        // A price of 12.5 is stored as "$12.50" in en-US.
        case LineItemEditType.DealerPrice: DealerPrice = ((double)data.NewData).ToString("c"); break;
        case LineItemEditType.CustomerPrice: CustomerPrice = ((double)data.NewData).ToString("c"); break;
        // A null check box state counts as not rejected.
        case LineItemEditType.Rejected: Rejected = (bool?)data.NewData == true; break;
      }
      // Raised after the row's value is stored, so handlers already read the new value.
      Edited?.Invoke(editType, data);
    }

    public bool PriceRowIsVisible(LineItemPriceType priceType) {
      switch (priceType) {
        case LineItemPriceType.Manufacturer: return SharedResources.Settings.ManufacturerPriceVisible;
        case LineItemPriceType.Dealer: return SharedResources.Settings.DealerPriceVisible;
        // Customer and any other value read the customer flag.
        default: return SharedResources.Settings.CustomerPriceVisible;
      }
    }

    /// <summary>The price grid row of a price: the visible rows in manufacturer, dealer, customer order; -1 when hidden.</summary>
    public int GetPriceRowLocation(LineItemPriceType priceType) {
      // Each visible row above the asked one adds one. If the manufacturer row is hidden and the
      // dealer and customer rows show, Dealer gives 0 and Customer gives 1. With all three shown,
      // Customer gives 2.
      if (!PriceRowIsVisible(priceType))
        return -1;
      int row = 0;
      if (priceType != LineItemPriceType.Manufacturer && PriceRowIsVisible(LineItemPriceType.Manufacturer))
        row++;
      if (priceType == LineItemPriceType.Customer && PriceRowIsVisible(LineItemPriceType.Dealer))
        row++;
      return row;
    }

    /// <summary>List prices show when the header shows the list price column.</summary>
    public bool ListPriceIsVisible() {
      // CustomerListPrice has the same enum value as the manufacturer and dealer list price
      // columns, so this one header column governs all three list prices.
      return SharedResources.HeaderControl.ColumnList.GetColumn(LineItemDisplayColumns.CustomerListPrice).Visible;
    }

    /// <summary>The dealer and customer custom price forms open when the settings show them.</summary>
    public bool EditPriceScreenAllowed(LineItemPriceType priceType) {
      switch (priceType) {
        case LineItemPriceType.Dealer: return SharedResources.Settings.DlrCustomPriceVisible;
        case LineItemPriceType.Customer: return SharedResources.Settings.CtrCustomPriceVisible;
        // The manufacturer price has no custom price form.
        default: return false;
      }
    }

    public string GetPriceButtonLabel(LineItemPriceType priceType) {
      switch (priceType) {
        case LineItemPriceType.Manufacturer: return LineItemControlResources.Strings.Manufacturer;
        case LineItemPriceType.Dealer: return LineItemControlResources.Strings.Dealer;
        default: return LineItemControlResources.Strings.Customer;
      }
    }

    public string GetPriceButtonToolTip(LineItemPriceType priceType) {
      // The price's label fills the resource text's first placeholder.
      return string.Format(LineItemControlResources.Strings.OpenThe0PriceForm, GetPriceButtonLabel(priceType));
    }

    /// <summary>The extended price of the row as a number (0 when it is not a currency amount).</summary>
    public double GetCalculatedPriceInformationForLineItem(LineItemPriceType priceType, LineItemPriceCategory category) {
      // Any type other than manufacturer or dealer reads the customer's extended price.
      string price = (priceType == LineItemPriceType.Manufacturer) ? ManufacturerExtended :
        (priceType == LineItemPriceType.Dealer) ? DealerExtended : CustomerExtended;
      double value;
      // TryParse leaves 0 when the text is empty or not a currency amount. In en-US "$1,234.50"
      // gives 1234.5.
      double.TryParse(price, NumberStyles.Currency, CultureInfo.CurrentCulture, out value);
      return value;
    }

    public CellInformationButtons GetButtonInformation(LineItemDisplayColumns column, ButtonTypes buttonType) {
      // A missing master gives Guid.Empty, and a master row has no line item, so its button's
      // LineItemID is Guid.Empty.
      return new CellInformationButtons(column, buttonType,
        (LineItemMaster != null) ? LineItemMaster.LineItemMasterID : Guid.Empty,
        (LineItem != null) ? LineItem.LineItemID : Guid.Empty);
    }

    public void RefreshAllInformation(bool clearExistingControls) {
      RefreshLine?.Invoke(clearExistingControls);
    }

    public void RefreshThisParentLine(bool clearExistingControls) {
      RefreshParentLine?.Invoke(clearExistingControls);
    }

    public void RefreshAllChildLines(bool clearExistingControls) {
      RefreshChildLines?.Invoke(clearExistingControls);
    }

    public void ChangeChildLineVisibilty() {
      ChildLineVisibilityChanged?.Invoke(this, EventArgs.Empty);
    }

    public void ActivateButtonClick(CellInformationButtons button) {
      ButtonClick?.Invoke(this, button);
    }

    public void ActivateIconClick(IconInformation icon) {
      IconClick?.Invoke(this, icon);
    }

    public void ActivateMouseDoubleClick() {
      MouseDoubleClick?.Invoke(this, EventArgs.Empty);
    }

    public void ActivateMouseRightClick() {
      MouseRightClick?.Invoke(this, EventArgs.Empty);
    }

    public void LineItemSelected() {
      Selected?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>
    /// Passes on the original sender and arguments, not this row.
    /// </summary>
    public void ControlDragEnter(object sender, DragEventArgs e) {
      DragEnter?.Invoke(sender, e);
    }

    public void EnableDragAndDrop() {
      DragAndDropEnabled = true;
    }

    public void DisableDragAndDrop() {
      DragAndDropEnabled = false;
    }

    /// <summary>
    /// Only stored here and read through LineItemControlDataEdit.
    /// </summary>
    public void SetLineItemControlDataEdit(bool editing) {
      LineItemControlDataEdit = editing;
    }

    public void SetLineItemControlDataEventInProgress(bool inProgress) {
      LineItemControlDataEventInProgress = inProgress;
    }
  }
}
