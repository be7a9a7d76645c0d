using ZALDETIA.WinControls.Utils;
using System.Windows.Forms;


namespace ZALDETIA.WinControls.Utils 
{

	#region Delegates
	/// <summary>
	/// The delegate used for handling drag and drop 
	/// onto a cell
	/// </summary>
	public delegate void  CellDragEventHandler( object data, CellDragEventArgs cde, DragEventArgs de );
	#endregion
}
