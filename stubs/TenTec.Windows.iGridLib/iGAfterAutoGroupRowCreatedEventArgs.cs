// Stand-in for 10Tec iGrid's AfterAutoGroupRowCreated arguments (see iGrid.cs): the new group
// row, the first row of its group and the column grouped by.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGAfterAutoGroupRowCreatedEventArgs : EventArgs
    {
        public iGAfterAutoGroupRowCreatedEventArgs(int autoGroupRowIndex, int groupedRowIndex, int groupedColIndex)
        {
            AutoGroupRowIndex = autoGroupRowIndex;
            GroupedRowIndex = groupedRowIndex;
            GroupedColIndex = groupedColIndex;
        }

        public int AutoGroupRowIndex { get; private set; }

        public int GroupedRowIndex { get; private set; }

        public int GroupedColIndex { get; private set; }
    }
}
