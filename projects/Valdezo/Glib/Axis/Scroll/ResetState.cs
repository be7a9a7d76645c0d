/*
 * Two states of a scroll bar's reset button: normal or pressed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Scroll
{
	public enum ResetState { Normal, Pressed }
}
