// Stand-in for 10Tec iGrid's CellClick arguments (see iGrid.cs): the cell clicked.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGCellClickEventArgs : EventArgs
    {
        public iGCellClickEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; private set; }

        public int ColIndex { get; private set; }
    }
}
