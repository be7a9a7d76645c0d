using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis
{
	// X: the label builders' name of the horizontal axis (NumbericLabelBuilder, StringLabelBuilder).
	public enum AxisTypes { Horizontal, Vertical, X = Horizontal }
}
