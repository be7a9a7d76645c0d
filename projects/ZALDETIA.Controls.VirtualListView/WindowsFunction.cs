using System;
using System.Runtime.InteropServices;

namespace ZALDETIA.Controls.VirtualListView
{
    /// <summary>
    /// The user32 calls the list view makes on its native control.
    /// </summary>
    internal static class WindowsFunction
    {
        internal enum ScrollBar
        {
            Horizontal = 0,
            Vertical = 1
        }

        [DllImport("user32.dll")]
        internal static extern int SendMessage(IntPtr hWnd, int msg, int wParam, int lParam);

        [DllImport("user32.dll")]
        internal static extern int SendMessage(IntPtr hWnd, int msg, int wParam, ref RECT lParam);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        internal static extern int SendMessage(IntPtr hWnd, int msg, int wParam, ref LV_COLUMN lParam);

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        internal static extern int SendMessagePtr(IntPtr hWnd, int msg, int wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        internal static extern IntPtr BeginPaint(IntPtr hWnd, ref PAINTSTRUCT ps);

        [DllImport("user32.dll")]
        internal static extern bool EndPaint(IntPtr hWnd, ref PAINTSTRUCT ps);

        [DllImport("user32.dll")]
        internal static extern int GetScrollPos(IntPtr hWnd, ScrollBar bar);
    }
}
