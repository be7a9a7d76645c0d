/*
 * Names which scroll bar part is active: arrows, page areas, thumb, reset, or None.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Scroll
{
	public enum ScrollState { None, DecreaseArrow, IncreaseArrow, PageDecrease, PageIncrease, Thumb, Reset }
}
