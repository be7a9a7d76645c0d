namespace ZALDETIA.Controls.VirtualListView
{
    /// <summary>Window messages the list view handles.</summary>
    internal static class WM
    {
        internal const int PAINT = 0x000F;
        internal const int ERASEBKGND = 0x0014;
    }

    /// <summary>Common control notification codes.</summary>
    internal static class NM
    {
        internal const int CLICK = -2;
        internal const int CUSTOMDRAW = -12;
    }

    /// <summary>List view notification codes.</summary>
    internal static class LVN
    {
        internal const int CACHEHINT = -113;
    }

    /// <summary>List view messages.</summary>
    internal static class LVM
    {
        private const int FIRST = 0x1000;
        internal const int GETITEMRECT = FIRST + 14;
        internal const int HITTEST = FIRST + 18;
        internal const int ENSUREVISIBLE = FIRST + 19;
        internal const int GETTOPINDEX = FIRST + 39;
        internal const int GETITEMSPERPAGE = FIRST + 40;
        internal const int SETITEMSTATE = FIRST + 43;
        internal const int GETITEMSTATE = FIRST + 44;
        internal const int SETITEMCOUNT = FIRST + 47;
        internal const int GETSELECTEDCOUNT = FIRST + 50;
        internal const int GETHEADER = FIRST + 31;
        internal const int GETNEXTITEM = FIRST + 12;
        internal const int SETEXTENDEDLISTVIEWSTYLE = FIRST + 54;
        internal const int GETSUBITEMRECT = FIRST + 56;
    }

    /// <summary>Header control messages.</summary>
    internal static class HDM
    {
        internal const int GETITEMRECT = 0x1200 + 7;
    }

    /// <summary>LVITEM mask flags.</summary>
    internal static class LVIF
    {
        internal const int STATE = 0x0008;
    }

    /// <summary>LV_COLUMN mask flags.</summary>
    internal static class LVCF
    {
        internal const int ORDER = 0x0020;
    }

    /// <summary>Hit test results.</summary>
    internal static class LVHITTEST
    {
        internal const uint ONITEMSTATEICON = 0x0008;
    }

    /// <summary>Item search and state flags.</summary>
    internal enum ValuesMask
    {
        LVNI_SELECTED = 0x0002
    }
}
