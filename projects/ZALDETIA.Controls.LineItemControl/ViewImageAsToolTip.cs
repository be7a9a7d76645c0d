using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The tooltip of a line's picture: the picture at full size.</summary>
  public class ViewImageAsToolTip : ToolTip {
    /// <summary>Draw the tooltip in software rather than on the graphics card.</summary>
    public bool ForceSoftwareMode { get; set; }

    public void Initialize(BitmapImage image) {
      Content = new Image() { Source = image, Stretch = System.Windows.Media.Stretch.None };
      Opened += (sender, e) => {
        HwndSource source = System.Windows.PresentationSource.FromVisual((ToolTip)sender) as HwndSource;
        if (ForceSoftwareMode && source != null)
          source.CompositionTarget.RenderMode = RenderMode.SoftwareOnly;
      };
    }
  }
}
