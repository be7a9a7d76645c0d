/*
 * Declares plain structures laid out for list view and header window messages, including the
 * record filled in by a hit test.
 */
using System.Drawing;
using System.Security;

namespace ZALDETIA.Controls.VirtualListView
{
    #region Private Structures

    internal struct HDLAYOUT
    {
        internal RECT prc;
        internal WINDOWPOS pwpos;
    }

    internal struct LVDISPINFO
    {
        public NMHDR hdr;
        public LVITEM item;
    }

    internal struct LVHITTESTINFO
    {
        internal Point pt;
        internal uint flags;
        /// <summary>
        /// Read back after a hit test; a click toggles a check box only when this is above -1 and
        /// iSubItem is 0.
        /// </summary>
        internal int iItem;
        internal int iSubItem;
    }
    #endregion
}
