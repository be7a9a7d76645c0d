// Stand-in for 10Tec iGrid's CustomGroupValue arguments (see iGrid.cs): the cell being grouped;
// the handler may replace the value it is grouped by.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGCustomGroupValueEventArgs : EventArgs
    {
        public iGCustomGroupValueEventArgs(int rowIndex, int colIndex, object value)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            Value = value;
        }

        public int RowIndex { get; private set; }

        public int ColIndex { get; private set; }

        public object Value { get; set; }
    }
}
