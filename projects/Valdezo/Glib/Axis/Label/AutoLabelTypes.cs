/*
 * Lists the label layouts ScaleManager's overlap checks return; NotOverlapped means the labels fit
 * as drawn.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Label
{
	public enum AutoLabelTypes { NotOverlapped, Truncated, Staggered, TruncatedStaggered, Rotate45, Rotate90, StaggeredRotate90 }
}
