// Stand-in for 10Tec iGrid's AfterCommitEdit arguments (see iGrid.cs): the cell whose edit the
// user committed.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGAfterCommitEditEventArgs : EventArgs
    {
        public iGAfterCommitEditEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; private set; }

        public int ColIndex { get; private set; }
    }
}
