// Stand-in for 10Tec iGrid's ColHdrClick arguments (see iGrid.cs): the column whose header was clicked.
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGColHdrClickEventArgs : EventArgs
    {
        public iGColHdrClickEventArgs(int colIndex)
        {
            ColIndex = colIndex;
        }

        public int ColIndex { get; private set; }
    }
}
