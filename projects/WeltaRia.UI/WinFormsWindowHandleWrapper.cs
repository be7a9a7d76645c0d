using System;
using System.Windows.Forms;

namespace WeltaRia.UI
{
    /// <summary>
    /// The window handle of a WPF window handed to WinForms as an owner; the info link viewer
    /// brings that WPF window forward again when it closes.
    /// </summary>
    public class WinFormsWindowHandleWrapper : IWin32Window
    {
        private readonly IntPtr m_oHandle;

        public WinFormsWindowHandleWrapper(IntPtr Handle)
        {
            m_oHandle = Handle;
        }

        public IntPtr Handle
        {
            get { return m_oHandle; }
        }
    }
}
