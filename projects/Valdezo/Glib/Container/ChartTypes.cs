/*
 * Lists the chart kinds: bar, stacked, line, area, pie, doughnut, scatter, bubble,
 * high-low-open-close, candlestick, surface and multiple.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Container
{
	public enum ChartTypes { VerticalBar, HorizontalBar, VerticalStackedBar100, HorizontalStackedBar100, Line, Area, StackedArea100, Pie, Doughnut, Scatter, Bubble, BubbleWithX, HighLowOpenClose, CandleStick, Surface, Multiple, HorizontalMultiple, Bar }
}
