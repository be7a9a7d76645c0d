using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis
{
	// AutoAdjust: HorizontrolMultipleChart's name of the automatic scale; Linear (LineChart, HorizontalGroupBarChart)
	// the normal one; Fixed (AreaChart) the unit one.
	public enum AxisScaleTypes { Auto, Normal, Log, Percent, Unit, Class, None, Automatic = Auto, AutoAdjust = Auto, Linear = Normal, Fixed = Unit }
}
