using System;
using System.Windows.Forms;

namespace TormeVex
{
    public static partial class UIHelper
    {
        /// <summary>
        /// Makes a Windows Forms form the owner of a WPF window (WeltaRia.FavoritesWindows, WeltaRiaEditor.Screens and WeltaRia.PKTestHarness open their WPF dialogs over a form),
        /// through the window's interop helper; TormeVex references no WPF assembly, so the helper is found by name.
        /// </summary>
        public static void SetWPFWindowWithWinFormsParentWindow(System.Windows.DependencyObject window, IWin32Window parent)
        {
            if (window == null || parent == null)
                return;
            Type helperType = Type.GetType("System.Windows.Interop.WindowInteropHelper, PresentationFramework, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35", true);
            object helper = Activator.CreateInstance(helperType, window);
            helperType.GetProperty("Owner").SetValue(helper, parent.Handle, null);
        }
    }
}
