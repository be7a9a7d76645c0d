// Stand-in for 10Tec iGrid's RowHdrClick arguments (see iGrid.cs): the row whose header was clicked.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGRowHdrClickEventArgs : EventArgs
    {
        public iGRowHdrClickEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; private set; }

        public int ColIndex { get; private set; }
    }
}
