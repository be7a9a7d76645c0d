using System;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace TormeVex
{
    /// <summary>
    /// The WPF window the client's WPF screens derive from (the favorites window; the editor's and the PK test harness's XAML name it too):
    /// it takes its icon from a Windows Forms icon, as the forms that open it have one.
    /// </summary>
    public partial class WPFWindowWrapper : Window
    {
        /// <summary>Gives this window the Windows Forms icon.</summary>
        public void SetIconFromWinFormsIcon(System.Drawing.Icon icon)
        {
            SetIconFromWinFormsIcon(this, icon);
        }

        /// <summary>Gives a WPF window the Windows Forms icon; no icon leaves it as it is.</summary>
        public static void SetIconFromWinFormsIcon(Window window, System.Drawing.Icon icon)
        {
            if (icon != null)
                window.Icon = Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
        }
    }
}
