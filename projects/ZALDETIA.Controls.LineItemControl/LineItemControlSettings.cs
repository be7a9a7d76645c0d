using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// The line item list's settings for one quote: the view, which price rows show and which prices
  /// may be edited, and the programming points that may change the prices shown.
  /// </summary>
  public class LineItemControlSettings : BaseQuoteProgrammingPointParams {
    public LineItemControlSettings(clsApplicationObject appObject, clsQuotation quote)
      : base(appObject, quote) {
    }

    public AProgrammingPoints ProgrammingPoints { get; set; }
    public LineItemControlViews LineItemControlView { get; set; }
    public bool ShowPromotionalCustomerPricing { get; set; }
    public bool ShowExtraIcons { get; set; }
    public bool ShowRemakeIcon { get; set; }
    public int MaxCommentLength { get; set; }

    public bool ManufacturerPriceVisible { get; set; }
    public bool DealerPriceVisible { get; set; }
    public bool CustomerPriceVisible { get; set; } = true;
    public bool EditDlrPrice { get; set; }
    public bool EditCtrPrice { get; set; }
    public bool DlrCustomPriceVisible { get; set; }
    public bool CtrCustomPriceVisible { get; set; }

    /// <summary>A custom line item control is drawn when the configuration names its assembly.</summary>
    public bool ValidSettingsForCustomWPFControl {
      get {
        return !string.IsNullOrEmpty(AppObject.AppConfig.WPFCustomLineItemControlAssembly) &&
          !string.IsNullOrEmpty(AppObject.AppConfig.WPFCustomLineItemControlClass);
      }
    }
  }
}
