using System.Windows;
using System.Windows.Controls;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>
  /// A customer's own control drawn under a line item, loaded by the assembly and class names in the
  /// application configuration (WPFCustomLineItemControlAssembly, WPFCustomLineItemControlClass).
  /// </summary>
  public interface ICustomLineItemControl {
    LineItemDisplayData LineItemInformation { get; set; }
    bool ShowExpanderButton { get; }
    void RenderDataFull(bool clearExistingControls, Border border, Visibility visibility);
    void ClearData();
  }
}
