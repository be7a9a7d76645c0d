// Stand-in for 10Tec iGrid's RequestCellToolTipText arguments (see iGrid.cs): the cell whose tool
// tip is shown, and the text the handler gives it.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGRequestCellToolTipTextEventArgs : EventArgs
    {
        public iGRequestCellToolTipTextEventArgs(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }

        public int RowIndex { get; private set; }

        public int ColIndex { get; private set; }

        public string Text { get; set; }
    }
}
