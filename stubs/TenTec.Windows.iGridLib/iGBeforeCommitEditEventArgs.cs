// Stand-in for 10Tec iGrid's BeforeCommitEdit arguments (see iGrid.cs): the cell, the value about
// to be written, and the handler's answer (Proceed writes it, Cancel keeps the cell).
using System;

namespace TenTec.Windows.iGridLib
{
    public class iGBeforeCommitEditEventArgs : EventArgs
    {
        /// <summary>The callers pass null as the last argument; the stand-in keeps nothing of it.</summary>
        public iGBeforeCommitEditEventArgs(int rowIndex, int colIndex, string newText, object newValue, int newImageIndex, object newDropDownControlItem, object unused)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
            NewText = newText;
            NewValue = newValue;
            NewImageIndex = newImageIndex;
            NewDropDownControlItem = newDropDownControlItem;
        }

        public int RowIndex { get; private set; }

        public int ColIndex { get; private set; }

        public string NewText { get; set; }

        public object NewValue { get; set; }

        public int NewImageIndex { get; set; }

        public object NewDropDownControlItem { get; set; }

        public iGEditResult Result { get; set; }
    }
}
