/*
 * Auto plus the nine places of a three-by-three grid, from top-left through bottom-right.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Styles
{
	public enum ValdezoContentAlignment { Auto, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }
}
