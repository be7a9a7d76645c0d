using System.Drawing;
using TormeVex;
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
    public bool UseCustomerListPriceCodes { get; set; }

    public bool LeadTimeVisible { get; set; }
    public bool CommentVisible { get; set; }
    public string CommentHeaderName { get; set; }
    public bool PKVersionVisible { get; set; }
    public bool EditCustomLIQuantity { get; set; }
    public ConfiguratorStructList Configurators { get; set; }
    public bool ColorUserEnteredParts { get; set; }
    public Color QuantityColor { get; set; }
    /// <summary>Only the first line item of a master gets a row under it.</summary>
    public bool ShowFirstLIOnly { get; set; }
    public bool UseWireFrameForImage { get; set; }
    public bool ZeroLinesIsNotAnError { get; set; }

    /// <summary>A custom line item control is drawn when the configuration names its assembly.</summary>
    public bool ValidSettingsForCustomWPFControl {
      get {
        return !string.IsNullOrEmpty(AppObject.AppConfig.WPFCustomLineItemControlAssembly) &&
          !string.IsNullOrEmpty(AppObject.AppConfig.WPFCustomLineItemControlClass);
      }
    }
  }
}
