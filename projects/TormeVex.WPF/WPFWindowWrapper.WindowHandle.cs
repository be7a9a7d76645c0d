using System;
using System.Windows.Interop;

namespace TormeVex
{
    public partial class WPFWindowWrapper
    {
        /// <summary>This window as a Windows Forms owner (the configurator and the error dialog open over it in the PK test harness).</summary>
        public System.Windows.Forms.IWin32Window GetWindowHandle()
        {
            return new WindowHandle(new WindowInteropHelper(this).Handle);
        }

        private class WindowHandle : System.Windows.Forms.IWin32Window
        {
            public WindowHandle(IntPtr handle) { Handle = handle; }
            public IntPtr Handle { get; }
        }
    }
}
