using System;
using TormeVex;

namespace TormeVex
{
    /// <summary>
    /// A copy or paste asked of a grid: the grid, its kind and the operation (written from the
    /// lookup screens' and the editor's calls; in no project).
    /// </summary>
    public class GridCopyPasteEventArgs : EventArgs
    {
        public GridCopyPasteEventArgs()
        {
        }

        public GridCopyPasteEventArgs(object gridControl, GridControlTypes gridControlType, GridCopyPasteFunctionTypes funtionType)
        {
            this.GridControl = gridControl;
            this.GridControlType = gridControlType;
            this.FuntionType = funtionType;
        }

        public object GridControl { get; set; }
        public GridControlTypes GridControlType { get; set; }
        public GridCopyPasteFunctionTypes FuntionType { get; set; }
    }
}
