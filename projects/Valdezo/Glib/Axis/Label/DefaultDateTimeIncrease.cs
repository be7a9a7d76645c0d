/*
 * Names time units, from ticks up to years, for a default date increase.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Label
{
	public enum DefaultDateTimeIncrease { Ticks, Milliseconds, Seconds, Minutes, Hours, Days, Weeks, Months, Years }
}
