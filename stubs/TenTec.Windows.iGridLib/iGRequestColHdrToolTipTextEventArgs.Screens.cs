// Stand-in for 10Tec iGrid's RequestColHdrToolTipText arguments (see iGrid.cs): the column whose
// header's tool tip is shown, and the text the handler gives it.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGRequestColHdrToolTipTextEventArgs : EventArgs
    {
        public iGRequestColHdrToolTipTextEventArgs(int colIndex)
        {
            ColIndex = colIndex;
        }

        public int ColIndex { get; private set; }

        public string Text { get; set; }
    }
}
