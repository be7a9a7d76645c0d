using System;
using System.Windows.Forms;

namespace ZALDETIA.WinControls.Component
{
	///<summary>
	/// IconMouseEventHandler delegate type
	///</summary>
	public delegate void IconMouseEventHandler(Cell sender , string iconKey, MouseEventArgs e);

	///<summary>
	/// ShiftMouseEventHandler delegate type
	///</summary>
	public delegate void ShiftMouseEventHandler(Cell sender, Shift shift, EventArgs e);
}
