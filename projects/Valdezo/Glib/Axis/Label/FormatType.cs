/*
 * Names label format kinds: none, general and numeric styles, date and time patterns, and Custom.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Label
{
	public enum FormatType { None, General, Number, Decimal, Fixed_Point, Currency, Percent, Scientific, Roundtrip, ShortDate, LongDate, ShortTime, LongTime, LongDateShortTime, LongDateLongTime, MonthDay, YearMonth, Custom }
}
