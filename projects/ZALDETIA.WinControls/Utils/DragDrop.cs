/*
 * Declares a delegate carrying drag data with cell and framework drag arguments.
 */
using System;
using System.Windows.Forms;

namespace ZALDETIA.WinControls.Utils
{
    public delegate void CellDragEventHandler(Object data, CellDragEventArgs cde, DragEventArgs de);

}
