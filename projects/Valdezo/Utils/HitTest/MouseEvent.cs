/*
 * Tells a mouse move apart from a mouse click.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Utils.HitTest
{
	public enum MouseEvent { MouseMove, MouseClick }
}
