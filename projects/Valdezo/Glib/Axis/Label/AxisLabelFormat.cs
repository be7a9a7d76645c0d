/*
 * Names the date and time formats an axis label can take, or None.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Label
{
	public enum AxisLabelFormat { None, LongDate, LongDateLongTime, LongDateShortTime, LongTime, MonthDay }
}
