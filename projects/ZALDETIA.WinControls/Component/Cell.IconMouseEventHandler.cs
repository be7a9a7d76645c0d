/*
 * Declares event delegates that pass the sending Cell with an icon key or Shift.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls.Component
{
	public delegate void IconMouseEventHandler(Cell sender, string iconKey, MouseEventArgs e);
	public delegate void ShiftMouseEventHandler(Cell sender, Shift shift, EventArgs e);


}
