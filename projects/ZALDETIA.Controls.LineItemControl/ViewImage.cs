// Stand-in: the window that draws a line's prime containers at full size. Drawing the primes needs
// the product's renderer, which is not in the tree; this window carries the primes and the
// application icon and shows an empty canvas.
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace ZALDETIA.Controls.LineItemControl {
  public class ViewImage : Window {
    public ViewImage(System.Drawing.Icon applicationIcon, ArrayList primeContainers) {
      PrimeContainers = primeContainers;
      if (applicationIcon != null)
        Icon = Imaging.CreateBitmapSourceFromHIcon(applicationIcon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
      Content = new Canvas();
    }

    public ArrayList PrimeContainers { get; private set; }
  }
}
