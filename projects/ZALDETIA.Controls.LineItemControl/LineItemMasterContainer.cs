/*
 * Hosts the WPF line item list with a label of price totals docked under it, and a context menu of
 * three items. The dealer item raises ShowHideTotalDlrPrice. The lite item redraws the list's
 * columns in the other view. The PO item flips QuoteView. Both of the last two raise DisplayQuote
 * so the owner redraws. The visibility flags set by SetPricingFlags and SetLineItemPriceMenuItems
 * decide which totals UpdateTotalPrices writes. Initialize may load the PO view's control from an
 * assembly on disk.
 */
using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// A quote's line item list with its totals under it. Its menu shows or hides the dealer total,
  /// switches the list between the full and the lite view, and between the quote and the PO view;
  /// the PO view's list is the control the settings name, loaded when PO functionality is on.
  /// </summary>
  public class LineItemMasterContainer : UserControl {
    public delegate void OnDisplayQuote();
    public delegate void OnLineItemViewChanged();

    public event OnDisplayQuote DisplayQuote;
    public event OnLineItemViewChanged LineItemViewChanged;
    public event EventHandler ShowHideTotalDlrPrice;

    /// <summary>
    /// Tall enough for up to three lines of totals: list and manufacturer, then dealer, then
    /// customer.
    /// </summary>
    private readonly Label m_Totals = new Label { Dock = DockStyle.Bottom, Height = 60, Name = "Totals" };
    private readonly MenuItem m_DealerPriceMenuItem = new MenuItem("Dealer Price");
    private readonly MenuItem m_LiteViewMenuItem = new MenuItem("Lite View");
    private readonly MenuItem m_POViewMenuItem = new MenuItem("PO View");
    /// <summary>
    /// Matches the default of LineItemControlSettings.CustomerPriceVisible, so the customer total
    /// shows before any settings arrive.
    /// </summary>
    private bool m_CustomerPriceVisible = true;
    private bool m_DealerPriceVisible;
    private bool m_ManufacturerPriceVisible;

    public LineItemMasterContainer() {
      // The fill control is added before the bottom label, so WinForms docks the label first and
      // the list fills only the space above it.
      LineItemControl.Dock = DockStyle.Fill;
      Controls.Add(LineItemControl);
      Controls.Add(m_Totals);
      // This item does not toggle its own check mark. Its Checked state follows the settings
      // passed to SetLineItemPriceMenuItems.
      m_DealerPriceMenuItem.Click += (sender, e) => ShowHideTotalDlrPrice?.Invoke(this, EventArgs.Empty);
      m_LiteViewMenuItem.Click += (sender, e) => ChangeLineItemView();
      m_POViewMenuItem.Click += (sender, e) => ChangeQuoteView();
      ContextMenu = new ContextMenu(new[] { m_DealerPriceMenuItem, m_LiteViewMenuItem, m_POViewMenuItem });
    }

    /// <summary>
    /// Created by the property initializer before the constructor body runs, so the constructor can
    /// dock and add it.
    /// </summary>
    public WPFLineItemControl LineItemControl { get; } = new WPFLineItemControl();
    /// <summary>
    /// Stays null unless Initialize loads a control.
    /// </summary>
    public ILineItemControlPO LineItemControlPO { get; private set; }
    public LineItemMasterContainerSettings Settings { get; private set; }
    /// <summary>True while the quote's view (not the PO view) is shown.</summary>
    public bool QuoteView { get; private set; } = true;

    public double TotalListPrice { get; set; }
    public double TotalManufacturerPrice { get; set; }
    public double SubTotalDealerPrice { get; set; }
    public double TotalDealerPrice { get; set; }
    public double SubTotalCustomerPrice { get; set; }
    public double TotalCustomerPrice { get; set; }
    public double TotalFreight { get; set; }
    public double TotalSalesTax { get; set; }
    public double TotalLabor { get; set; }
    public double TotalDealerTax1 { get; set; }
    public double TotalDealerTax2 { get; set; }
    public double TotalDealerSH { get; set; }
    public double TotalDealerH { get; set; }
    public double TotalDealerMiscl { get; set; }
    public bool TotalDlrTaxOverRide1 { get; set; }
    public bool TotalDlrTaxOverRide2 { get; set; }
    public bool TotalDlrSHOverRide { get; set; }
    public bool TotalDlrHOverRide { get; set; }
    public bool TotalDlrMiscOverRide { get; set; }

    /// <summary>Takes the settings; loads the PO view's control when PO functionality is on and a class is named.</summary>
    public void Initialize(LineItemMasterContainerSettings settings) {
      Settings = settings;
      // The PO menu item follows POViewAllowed alone, even when no PO control was loaded.
      m_POViewMenuItem.Enabled = settings.POViewAllowed;
      if (settings.EnablePOFunctionality && !string.IsNullOrEmpty(settings.POControlAssemblyName) && !string.IsNullOrEmpty(settings.POControlClassName)) {
        // A null path leaves just the file name, which LoadFrom resolves against the current
        // directory. A missing file throws.
        Assembly assembly = Assembly.LoadFrom(Path.Combine(settings.POControlAssemblyPath ?? string.Empty, settings.POControlAssemblyName));
        // The class name is matched ignoring case. An unknown class gives null, and a class that
        // does not implement ILineItemControlPO throws InvalidCastException.
        LineItemControlPO = (ILineItemControlPO)assembly.CreateInstance(settings.POControlClassName, true);
      }
    }

    /// <summary>Which price totals show, as the list's settings show the prices.</summary>
    public void SetPricingFlags(LineItemControlSettings settings) {
      m_CustomerPriceVisible = settings.CustomerPriceVisible;
      m_ManufacturerPriceVisible = settings.ManufacturerPriceVisible;
      // The dealer flag is set by the call below, which also redraws the totals.
      SetLineItemPriceMenuItems(settings);
    }

    /// <summary>
    /// Can be called alone to follow a change of the dealer price or the view without touching the
    /// customer and manufacturer flags.
    /// </summary>
    public void SetLineItemPriceMenuItems(LineItemControlSettings settings) {
      m_DealerPriceVisible = settings.DealerPriceVisible;
      m_DealerPriceMenuItem.Checked = settings.DealerPriceVisible;
      m_LiteViewMenuItem.Checked = settings.LineItemControlView == LineItemControlViews.Lite;
      UpdateTotalPrices();
    }

    public void ClearAllItems() {
      LineItemControl.LineItemContainer.ClearAllItems(true);
    }

    /// <summary>Shows the totals of the prices that are visible.</summary>
    public void UpdateTotalPrices() {
      // The list total always shows. In en-US it begins "List: $1,000.00".
      string text = string.Format(CultureInfo.CurrentCulture, "List: {0:c}", TotalListPrice);
      if (m_ManufacturerPriceVisible)
        text += string.Format(CultureInfo.CurrentCulture, "   Manufacturer: {0:c}", TotalManufacturerPrice);
      // The two dealer taxes are shown summed. The total shown is the stored TotalDealerPrice and
      // is not added up here.
      if (m_DealerPriceVisible)
        text += string.Format(CultureInfo.CurrentCulture, "{0}Dealer: {1:c} + tax {2:c} + S/H {3:c} + H/D {4:c} + misc {5:c} = {6:c}", Environment.NewLine,
          SubTotalDealerPrice, TotalDealerTax1 + TotalDealerTax2, TotalDealerSH, TotalDealerH, TotalDealerMiscl, TotalDealerPrice);
      if (m_CustomerPriceVisible)
        text += string.Format(CultureInfo.CurrentCulture, "{0}Customer: {1:c} + freight {2:c} + labor {3:c} + tax {4:c} = {5:c}", Environment.NewLine,
          SubTotalCustomerPrice, TotalFreight, TotalLabor, TotalSalesTax, TotalCustomerPrice);
      m_Totals.Text = text;
    }

    private void ChangeLineItemView() {
      // With no settings yet, the method returns before the check mark is toggled, so the menu and
      // the view stay in step.
      LineItemControlSettings settings = LineItemControl.LineItemContainer.Settings;
      if (settings == null)
        return;
      // The toggled check mark is the new view: checked means Lite and unchecked means Full.
      m_LiteViewMenuItem.Checked = !m_LiteViewMenuItem.Checked;
      LineItemControl.LineItemContainer.ReDrawColumns(m_LiteViewMenuItem.Checked ? LineItemControlViews.Lite : LineItemControlViews.Full);
      // Listeners of LineItemViewChanged run before DisplayQuote redraws the quote.
      LineItemViewChanged?.Invoke();
      DisplayQuote?.Invoke();
    }

    private void ChangeQuoteView() {
      // The check mark shows the PO view, so it is the opposite of QuoteView.
      QuoteView = !QuoteView;
      m_POViewMenuItem.Checked = !QuoteView;
      DisplayQuote?.Invoke();
    }
  }
}
