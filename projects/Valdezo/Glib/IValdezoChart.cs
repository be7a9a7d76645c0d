/*
 * A chart's kind and its real 3D view settings, both read-only; ValdezoChart implements it.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Container;
using Valdezo.Glib.Drawing;

namespace Valdezo.Glib
{
	public interface IValdezoChart
	{
		ChartTypes Chart { get; }
		Real3DView Real3DSetting { get; }
	}
}
