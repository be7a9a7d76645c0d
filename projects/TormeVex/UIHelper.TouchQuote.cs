using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Input;

namespace TormeVex
{
    /// <summary>The touch screens' styles and on-screen keyboard (WeltaRia.PKTestHarness's touch quote assessments, ParadigmPlus's line images).</summary>
    public static partial class UIHelper
    {
        /// <summary>A window's bounds in screen pixels.</summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }

        /// <summary>
        /// The style of that name for that kind of element in the screen's style dictionary, keyed
        /// "{target}.{name}" (one name styles several kinds: "FormHeader" is a rectangle's and a row's); null when it has none.
        /// </summary>
        public static Style GetStyle(StyleTarget target, string name, ResourceDictionary styles)
        {
            string key = target + "." + name;
            return styles != null && styles.Contains(key) ? styles[key] as Style : null;
        }

        /// <summary>Whether the machine has a touch screen.</summary>
        public static bool IsTouchEnabledMachine()
        {
            return Tablet.TabletDevices.Cast<TabletDevice>().Any(device => device.Type == TabletDeviceType.Touch);
        }

        private const string TouchKeyboardWindowClass = "IPTip_Main_Window";
        private const int WM_SYSCOMMAND = 0x0112;
        private const int SC_CLOSE = 0xF060;

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr FindWindow(string className, string windowName);
        [DllImport("user32.dll")]
        private static extern bool IsWindowVisible(IntPtr window);
        [DllImport("user32.dll")]
        private static extern bool GetWindowRect(IntPtr window, out RECT rect);
        [DllImport("user32.dll")]
        private static extern IntPtr PostMessage(IntPtr window, int message, int wParam, int lParam);

        /// <summary>Closes the on-screen touch keyboard when it shows.</summary>
        public static void HideTouchKeyboard()
        {
            IntPtr keyboard = FindWindow(TouchKeyboardWindowClass, null);
            if (keyboard != IntPtr.Zero)
                PostMessage(keyboard, WM_SYSCOMMAND, SC_CLOSE, 0);
        }

        /// <summary>Where the on-screen touch keyboard shows; null when it does not.</summary>
        public static RECT? FindTouchKeyboardLocation()
        {
            IntPtr keyboard = FindWindow(TouchKeyboardWindowClass, null);
            RECT rect;
            if (keyboard == IntPtr.Zero || !IsWindowVisible(keyboard) || !GetWindowRect(keyboard, out rect))
                return null;
            return rect;
        }
    }
}
